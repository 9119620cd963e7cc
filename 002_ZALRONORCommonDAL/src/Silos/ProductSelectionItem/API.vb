' Reads, saves and deletes product selection items through stored procedures, and keeps read
' results in an in-memory cache. Get first drops expired entries, then looks for a cached result
' that can answer the request, queries the database only on a miss, and returns a filtered copy
' built by CacheItem.ApplyLinq. Save and Delete each run one procedure and then clear the related
' caches through CacheExpiry, whatever the procedure's outcome. Each call stamps
' LastActivityDateTime and brackets its work with the shared hourglass callbacks.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.ProductSelectionItem
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Cache of loaded results for this silo; CacheExpiry clears the one reached through
	''' RENNONOR.DataLayer after any save or delete.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ProductSelectionItem"

	''' <summary>
	''' True only when exactly one cached item has this id; a missing id and two items sharing it
	''' both give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
		Get
			Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Either argument may be Nothing; results come from the cache when a live entry covers them,
	''' otherwise from usp_GetProductSelectionItem.
	''' </summary>
	Public Function [Get](Optional ParentProductID As Int32? = Nothing, Optional ProductTypeID As Int32? = Nothing) As CacheItem

		Dim item2 As CacheItem
		Dim logMessage As String = Nothing

		' Starts as an empty item holding the request and is replaced by a cached item if one
		' matches below.
		Dim currentAPI As New CacheItem(ParentProductID, ProductTypeID)

		ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try

			'Clean up expired items from the cache
			Dim item As CacheItem
			' Count is read once, so the loop takes as many items as were present at the start and
			' puts back only those expiring later than now; expired items are simply not re-added.
			For n = 1 To CacheItemList.Count
				If CacheItemList.TryTake(item) AndAlso Date.Compare(item.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(item)
			Next

			'Find the first cache item that matches the parameters

			For Each item In CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime)

				' Items are tried latest expiry first. A truncated result holds only the first
				' MaxRows rows, so filtering it could miss rows; it is reused only for the
				' identical parameter pair.
				If item.IsMaxRows Then 'Exact fit only
					If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ParentProductID, ParentProductID) AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
						currentAPI = item
						Exit For
					End If
				Else
					' A complete result can serve a narrower request: a cached item with no
					' ProductTypeID holds every type for its parent, and ApplyLinq later keeps the
					' requested type. Example: cached (ParentProductID 5, ProductTypeID Nothing)
					' answers a request for (5, 3).
					If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ParentProductID, ParentProductID) Then Continue For
					If item.ProductTypeID.HasValue Then
						If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For
					End If
					currentAPI = item
					Exit For
				End If


			Next

			' Cached items always carry MasterData, since they are added only after it is set; an
			' item still lacking it is loaded here.
			If currentAPI.MasterData Is Nothing Then

				' The ticks of the load time serve as the id that CacheExists looks up.
				currentAPI.CacheItemID = Date.Now.Ticks
				currentAPI.ProcName = "usp_GetProductSelectionItem"
				currentAPI.RootName = "ProductSelectionItem"
				currentAPI.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
				currentAPI.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductSelectionItem)
				currentAPI.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductSelectionItem)
				currentAPI.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductSelectionItem)

				Dim gdc As New Framework.Connection
				Dim adapter As New SqlDataAdapter
				Dim dt As New DataTable
				Dim startTicks As Long = Date.Now.Ticks

				currentAPI.Parameters = currentAPI.SQLParameters

				Try

					ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

					gdc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

					Dim cmd As SqlCommand
					cmd = New SqlCommand() With {
											.Connection = gdc.Conn,
											.CommandType = CommandType.StoredProcedure,
											.CommandTimeout = currentAPI.QueryTimeout,
											.CommandText = currentAPI.ProcName}

					cmd.Parameters.AddRange(currentAPI.SQLParameters.ToArray)

					adapter.SelectCommand = cmd

					dt.BeginLoadData()
					adapter.Fill(dt)

					dt.EndLoadData()

					Dim rowCount As Integer = dt.Rows.Count

					' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
					' first 500 rows are kept; a MaxRows of Nothing makes the comparison Nothing,
					' which If treats as False, so nothing is cut.
					If rowCount > currentAPI.MaxRows Then
						currentAPI.IsMaxRows = True
						dt = dt.AsEnumerable.Take(currentAPI.MaxRows.Value).CopyToDataTable
					End If

					currentAPI.MasterData = dt
					' Reached only after a successful Fill; an exception from opening or filling
					' skips this, so a failed load is never cached.
					CacheItemList.Add(currentAPI)

					'Handle performance logging and exceptions
					currentAPI.Finalise(logMessage, startTicks, Nothing, Nothing, Nothing)

				Catch e As SqlException
					currentAPI.Finalise(logMessage, startTicks, Nothing, Nothing, e)
				Catch e As Exception
					currentAPI.Finalise(logMessage, startTicks, Nothing, e, Nothing)
				Finally
					'Cleanup
					gdc?.CloseConn()
					gdc.Dispose()
					adapter.Dispose()
				End Try

				' A failed load is returned as it is, without the ApplyLinq copy.
				If Not currentAPI.Success Then
					Return currentAPI
				End If

			End If

			' Raised for cached truncated items as well as freshly loaded ones.
			If currentAPI.IsMaxRows Then
				ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentAPI)
			End If

			' Callers get a new item with its own table, so changes to it leave the cached
			' MasterData intact.
			item2 = currentAPI.ApplyLinq(ProductTypeID)

		Finally
			' Runs on every exit, including cache hits and the early return above.
			ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

		Return item2

	End Function

	''' <summary>
	''' Sends all five values; ProductSelectionItemID goes both in and out, so the id written by the
	''' procedure comes back as ReturnValue.
	''' </summary>
	Public Function Save(ItemQty As Decimal?,
												ParentProductID As Int32?,
												ProductID As Int32?,
												ProductOptionID As Int32?,
												ProductSelectionItemID As Int32?) As ProcResult

		Dim p As New List(Of SqlParameter)
		Dim logMessage As String = Nothing
		ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try
			p.Add(Helpers.ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
			p.Add(Helpers.ParameterHelper.CreateParameter("ParentProductID", SqlDbType.Int, ParameterDirection.Input, ParentProductID))
			p.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
			p.Add(Helpers.ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
			p.Add(Helpers.ParameterHelper.CreateParameter("ProductSelectionItemID", SqlDbType.Int, ParameterDirection.InputOutput, ProductSelectionItemID))

			Dim r As New Framework.ProcResult() With {
				.ProcName = "usp_SaveProductSelectionItem",
				.RootName = "ProductSelectionItem",
				.Parameters = p,
				.ProcType = Constants.Enums.ProcType.SAVE,
				.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
			}

			ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim gdc As New Framework.Connection
			Dim cmd As SqlCommand
			Dim startTicks As Long = Date.Now.Ticks

			Try
				gdc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

				cmd = New SqlCommand() With {
					.Connection = gdc.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductSelectionItem),
					.CommandText = r.ProcName
				}

				cmd.Parameters.AddRange(p.ToArray)
				cmd.ExecuteNonQuery()

				' The lookup by @ProductSelectionItemID relies on CreateParameter giving that
				' name; a DBNull result is raised here and lands in the general Exception handler,
				' so r is finalised with that error.
				If cmd.Parameters("@ProductSelectionItemID").Value Is DBNull.Value Then Throw (New Exception("No value was returned for ProductSelectionItemID"))

				r.ReturnValue = DirectCast(cmd.Parameters("@ProductSelectionItemID").Value, Int32?)

				r.Finalise(logMessage, startTicks, Nothing, Nothing, Nothing)

			Catch e As SqlException
				r.Finalise(logMessage, startTicks, Nothing, Nothing, e)
			Catch e As Exception
				r.Finalise(logMessage, startTicks, Nothing, e, Nothing)
			Finally
				' In Finally, so dependent caches are cleared even when the save failed.
				CacheExpiry.ExpireSaveRelatedCache()
				gdc?.CloseConn()
				gdc.Dispose()
			End Try

			Return r

		Finally
			ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' Runs usp_DeleteProductSelectionItem with the single id; unlike Save, r gets no ReturnValue.
	''' </summary>
	Public Function Delete(ProductSelectionItemID As Int32?) As ProcResult

		Dim p As New List(Of SqlParameter)
		Dim logMessage As String = Nothing

		ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try
			p.Add(Helpers.ParameterHelper.CreateParameter("ProductSelectionItemID", SqlDbType.Int, ParameterDirection.Input, ProductSelectionItemID))

			Dim r As New Framework.ProcResult() With {
												.ProcName = "usp_DeleteProductSelectionItem",
												.RootName = "ProductSelectionItem",
												.Parameters = p,
												.ProcType = Constants.Enums.ProcType.DELETE,
												.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
	}

			ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim gdc As New Framework.Connection

			Dim cmd As SqlCommand
			Dim startTicks As Long = Date.Now.Ticks

			Try

				gdc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

				cmd = New SqlCommand() With {
					.Connection = gdc.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductSelectionItem),
					.CommandText = r.ProcName
				}

				cmd.Parameters.AddRange(p.ToArray)
				cmd.ExecuteNonQuery()
				r.Finalise(logMessage, startTicks, Nothing, Nothing, Nothing)

			Catch e As SqlException
				r.Finalise(logMessage, startTicks, Nothing, Nothing, e)
			Catch e As Exception
				r.Finalise(logMessage, startTicks, Nothing, e, Nothing)
			Finally
				' As in Save, caches are cleared whether or not the delete succeeded.
				CacheExpiry.ExpireDeleteRelatedCache()
				gdc?.CloseConn()
				gdc.Dispose()
			End Try

			Return r

		Finally
			ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace
