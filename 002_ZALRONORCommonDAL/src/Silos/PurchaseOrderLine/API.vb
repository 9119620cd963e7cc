' Reads, saves and deletes PurchaseOrderLine records through stored procedures, keeping read
' results in an in-memory cache held by each instance. Get first drops expired items from
' CacheItemList, then reuses the newest matching item if there is one. Otherwise it runs
' usp_GetPurchaseOrderLine, trims the result to the configured row limit and caches it. Save and
' Delete call their procedures directly and then ask CacheExpiry to expire related cache. Errors
' from each database call are caught and recorded through Finalise on the returned object rather
' than thrown.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Shared by every call on this instance; Get takes items off and adds them back, and the
		''' BlockingCollection's default queue ordering keeps surviving items in their order.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "PurchaseOrderLine"

		Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one cached item carries this ID; IDs are set from
				' Date.Now.Ticks at load time.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
				Optional PurchaseOrderLineID As Int32? = Nothing
				) As CacheItem
			Dim qc As New CacheItem(PurchaseOrderLineID)
			Dim x As CacheItem
			Dim ea As String = Nothing
		
			RENNONOR.LastActivityDateTime = Date.Now
			Try
				' Mark inactive cache items for removal
				Dim n As Integer = CacheItemList.Count
				' Cycles once through the n items present at the start: each item is taken off and
				' added back only if its ExpiryDateTime is still in the future. If another thread
				' empties the collection first, TryTake fails and nothing is added back.
				For i As Integer = 1 To n
					If CacheItemList.TryTake(x) AndAlso x.ExpiryDateTime > Date.Now Then
						CacheItemList.Add(x)
					End If
				Next

				' Order by most recent expiry date
				For Each item In (From ci In CacheItemList
					Order By ci.ExpiryDateTime Descending)
					' Both branches that assign qc require ExactMatch on the line ID, so the first
					' matching item in descending expiry order is reused whether or not it was
					' truncated.
					If item.IsMaxRows AndAlso GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) Then
						qc = item
						Exit For
					ElseIf Not GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) Then
					Else
						qc = item
						Exit For
					End If
				Next

				' A reused cache item already had MasterData set by its own load, so only a
				' freshly built item reaches the database.
				If qc.MasterData Is Nothing Then
					' Set the RunTime parameters
					qc.CacheItemID = Date.Now.Ticks
					qc.ProcName = "usp_GetPurchaseOrderLine"
					qc.RootName = "PurchaseOrderLine"
					qc.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					qc.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine)
					' Expiry, timeout and row limit all come from the data layer's settings for
					' usp_GetPurchaseOrderLine.
					qc.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine)
					qc.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine)

					Dim p As New Connection()
					Dim command As SqlCommand
					Dim DataAdapter As New SqlDataAdapter
					Dim dt_CachItem As New DataTable
					Dim qstartStamp As Long = Date.Now.Ticks

					' The command below gets its own list from a second read of SQLParameters,
					' since a SqlParameter can belong to only one parameter collection.
					qc.Parameters = qc.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						' Open connection.
						p.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

						' Create command
						command = New SqlCommand With {
							.Connection = p.Conn,
							.CommandType = Data.CommandType.StoredProcedure,
							.CommandTimeout = qc.QueryTimeout,
							.CommandText = qc.ProcName
							}

						' Add parameters
						command.Parameters.AddRange(qc.SQLParameters.ToArray)

						' Fill the data table
						DataAdapter.SelectCommand = command
						' BeginLoadData suspends notifications, index upkeep and constraint checks
						' while Fill adds rows, and EndLoadData restores them.
						dt_CachItem.BeginLoadData()
						DataAdapter.Fill(dt_CachItem)
						dt_CachItem.EndLoadData()

						' Check for maxrows
						If dt_CachItem.Rows.Count > qc.MaxRows Then
							' With MaxRows = 1000 and 1200 rows returned, the item is flagged and
							' only the first 1000 rows are kept; with exactly 1000 rows, the table
							' is kept whole and the item is not flagged.
							qc.IsMaxRows = True
							dt_CachItem = dt_CachItem.AsEnumerable.Take(qc.MaxRows).CopyToDataTable
						End If

						' Cache the result
						qc.MasterData = dt_CachItem
						' If filling fails, the exception skips this line, so a failed load is
						' never added to the cache.
						CacheItemList.Add(qc)
						' Record the stats
						qc.Finalise(ea, qstartStamp, Nothing, Nothing, Nothing)
					Catch exSql As SqlException
						' Record the stats
						qc.Finalise(ea, qstartStamp, Nothing, Nothing, exSql)
					Catch ex As Exception
						' Record the stats
						qc.Finalise(ea, qstartStamp, Nothing, ex, Nothing)
					Finally
						If p IsNot Nothing Then
							p.CloseConn()
						End If
						p.Dispose()
						DataAdapter.Dispose()
					End Try

					'''' CacheItem failed so just return it
					If Not qc.Success Then
						' Success is whatever Finalise recorded; a failed item returns here before
						' the max-rows handler runs.
						Return qc
					End If
				End If

				If qc.IsMaxRows Then
					' Fires for every truncated result that is returned, including a reused cache
					' item, not only on the load that truncated it.
					RENNONOR.HandleDALIsMaxRows?.Invoke(qc)
				End If
				Return qc
			Finally
				' Runs on every exit from Get, including cache hits where the hourglass was never
				' shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function


		Public Function Save([BatchPrice] As Decimal?, 
				[BatchQty] As Decimal?, 
				[BatchSize] As Int32?, 
				[Notes] As String, 
				[ProductOptionID] As Int32?, 
				[PurchaseOrderID] As Int32?, 
				[PurchaseOrderLineID] As Int32?, 
				[SupplierProductID] As Int32?
				) As ProcResult
			Dim ParameterList As New List(Of SqlParameter)
			Dim p As ProcResult
			Dim ea As String = Nothing
		
			RENNONOR.LastActivityDateTime = Date.Now
			Try
				ParameterList.Add(ParameterHelper.CreateParameter("BatchPrice", SqlDbType.Money, ParameterDirection.Input, [BatchPrice]))
				ParameterList.Add(ParameterHelper.CreateParameter("BatchQty", SqlDbType.Decimal, ParameterDirection.Input, [BatchQty]))
				ParameterList.Add(ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, [BatchSize]))
				ParameterList.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, [Notes]))
				ParameterList.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, [ProductOptionID]))
				ParameterList.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, [PurchaseOrderID]))
				' InputOutput: the procedure's value for this parameter is read back after
				' execution and becomes ReturnValue.
				ParameterList.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, [PurchaseOrderLineID]))
				ParameterList.Add(ParameterHelper.CreateParameter("SupplierProductID", SqlDbType.Int, ParameterDirection.Input, [SupplierProductID]))

				p = New ProcResult With {
					.ProcName = "usp_SavePurchaseOrderLine",
					.RootName = "PurchaseOrderLine",
					.Parameters = ParameterList,
					.ProcType = Constants.Enums.ProcType.SAVE,
					.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					}

				RENNONOR.ShowDALHourGlass?.Invoke()
				Dim DALProv As New Connection
				Dim c As SqlCommand
				Dim qstartStamp As Long = Date.Now.Ticks

				Try
					DALProv.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					' Create command
					c = New SqlCommand With {
						.Connection = DALProv.Conn,
						.CommandType = Data.CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePurchaseOrderLine),
						.CommandText = p.ProcName
						}

					' Add parameters
					c.Parameters.AddRange(ParameterList.ToArray)

					c.ExecuteNonQuery()

					' The lookup by "@PurchaseOrderLineID" relies on the helper naming the
					' parameter with the @ prefix; a DBNull value raises an exception that the
					' Catch below records.
					If c.Parameters("@PurchaseOrderLineID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for PurchaseOrderLineID")
					Else
						p.ReturnValue = DirectCast(c.Parameters("@PurchaseOrderLineID").Value, Int32?)
					End If


					' If no errors then Record the stats
					p.Finalise(ea, qstartStamp, Nothing, Nothing, Nothing)
				Catch exSql As SqlException
					' Record the stats
					p.Finalise(ea, qstartStamp, Nothing, Nothing, exSql)
				Catch ex As Exception
					' Record the stats
					p.Finalise(ea, qstartStamp, Nothing, ex, Nothing)
				Finally
					' Runs whether the save succeeded or failed, and before the connection is
					' closed.
					CacheExpiry.ExpireSaveRelatedCache()

					If DALProv IsNot Nothing Then
						DALProv.CloseConn()
					End If
					DALProv.Dispose()
				End Try
				' Callers learn of a failure only from what Finalise recorded on this ProcResult.
				Return p
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Public Function Delete(
				ByVal PurchaseOrderLineID As Int32? 
				) As ProcResult
			Dim ParameterList As New List(Of SqlParameter)
			Dim p As ProcResult
			Dim ea As String = Nothing
		
			RENNONOR.LastActivityDateTime = Date.Now
			Try
				ParameterList.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))

				p = New ProcResult With {
					.ProcName = "usp_DeletePurchaseOrderLine",
					.RootName = "PurchaseOrderLine",
					.Parameters = ParameterList,
					.ProcType = Constants.Enums.ProcType.DELETE,
					.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					}

				RENNONOR.ShowDALHourGlass?.Invoke()
				Dim DALProv As New Connection
				Dim c As SqlCommand
				Dim qstartStamp As Long = Date.Now.Ticks

				Try
					DALProv.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					' Create command
					c = New SqlCommand With {
						.Connection = DALProv.Conn,
						.CommandType = Data.CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeletePurchaseOrderLine),
						.CommandText = p.ProcName
						}

					' Add parameters
					c.Parameters.AddRange(ParameterList.ToArray)

					c.ExecuteNonQuery()

					' If no errors then Record the stats
					p.Finalise(ea, qstartStamp, Nothing, Nothing, Nothing)
				Catch exSql As SqlException
					' Record the stats
					p.Finalise(ea, qstartStamp, Nothing, Nothing, exSql)
				Catch ex As Exception
					' Record the stats
					p.Finalise(ea, qstartStamp, Nothing, ex, Nothing)
				Finally
					' As in Save, related cache is expired even when the delete failed.
					CacheExpiry.ExpireDeleteRelatedCache()

					If DALProv IsNot Nothing Then
						DALProv.CloseConn()
					End If
					DALProv.Dispose()
				End Try
				Return p
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class
End Namespace
