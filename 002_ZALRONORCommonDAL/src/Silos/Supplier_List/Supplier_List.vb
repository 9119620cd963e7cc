' Serves supplier-list lookups from a per-instance in-memory cache and falls back to the
' usp_GetSupplier_List stored procedure when no cached result can answer the request. API.Get
' first drops expired entries, then looks for a cached result that matches all criteria or holds a
' broader, untruncated row set. On a miss it fills a DataTable, caps it at MaxRows and caches it.
' Both the hit path and the successful fetch end in CacheItem.ApplyLinq, which narrows the rows
' into a new CacheItem.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Reflection
Imports ZALRONOR.Common.Helpers

Namespace Silos.Supplier_List
Partial Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' This is instance-level rather than Shared, so each API object keeps its own cache, and the
	''' BlockingCollection lets concurrent Get calls take and add items.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Supplier_List"

	''' <summary>
	''' This is True only when exactly one cached item carries the id, so zero or duplicate ids give
	''' False.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsActive As Boolean = False, Optional SupplierTypeID As Integer? = Nothing) As CacheItem
		Dim cacheItem As New CacheItem(DBSearchText, IsActive, SupplierTypeID)
		Dim dataHash As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		' The Finally hides the hourglass on every exit, including the early failure return and
		' exceptions, although it is only shown on the database path.
		Try 'to manage the hourglass
			'delete expired entries
			For n = 1 To CacheItemList.Count
				Dim obsoleteitem As CacheItem = Nothing
				' The count is read once, and the default queue-backed collection hands items out
				' in order. Each item is therefore taken once, and only unexpired ones go back on
				' the end.
				If CacheItemList.TryTake(obsoleteitem) AndAlso obsoleteitem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(obsoleteitem)
			Next
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				' A truncated result may be missing rows, so it can only answer a request with
				' identical criteria.
				If item.IsMaxRows = True Then
					'check all fields in index against parameters
					If ExactMatch(item.DBSearchText, DBSearchText) = True AndAlso
						ExactMatch(item.IsActive, IsActive) = True AndAlso
						ExactMatch(item.SupplierTypeID, SupplierTypeID) = True Then
						'exact cached version available (all fields match)
						cacheItem = item
						Exit For
					End If
				Else
					'check only fields in index against parameters
					If item.DBSearchText <> DBSearchText Then Continue For
					' A complete result can serve any request it is a superset of. For example, an
					' item fetched with IsActive False and no type answers a request for IsActive
					' True and type 3, but an item fetched with IsActive True cannot answer
					' IsActive False.
					If item.IsActive = True AndAlso item.IsActive <> IsActive Then Continue For
					If item.SupplierTypeID IsNot Nothing AndAlso ExactMatch(item.SupplierTypeID, SupplierTypeID) = False Then Continue For
					'cached version with enough rows is available
					cacheItem = item
					Exit For
				End If
			Next
			' If MasterData is still Nothing, no cached item matched, so the fresh item built from
			' the arguments is fetched.
			If cacheItem.MasterData Is Nothing Then 'need to get it

				cacheItem.CacheItemID = DateTime.Now.Ticks

				cacheItem.ProcName = "usp_GetSupplier_List"

				cacheItem.RootName = "Supplier_List"

				cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplier_List)

				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplier_List)

				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplier_List)

				Dim db As New Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter()
				Dim dt As New DataTable
				Dim startTime As Long = DateTime.Now.Ticks
				cacheItem.Parameters = cacheItem.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()
					db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					cmd = New SqlCommand With {
						.Connection = db.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cacheItem.QueryTimeout,
						.CommandText = cacheItem.ProcName
					}
					cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()
					Dim rowCount = dt.Rows.Count
					' With MaxRows 500 and 620 returned rows, the item is flagged and only the
					' first 500 rows in procedure order are kept.
					If rowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
					End If
					cacheItem.MasterData = dt
					' The item is added only after a successful fill, because any exception jumps
					' to the Catch blocks and nothing is cached.
					CacheItemList.Add(cacheItem)
					cacheItem.Finalise(dataHash, startTime)

				Catch ex As SqlException
					cacheItem.Finalise(dataHash, startTime, ,, ex)
				Catch ex As Exception
					cacheItem.Finalise(dataHash, startTime, , ex)
				Finally
					db.CloseConn()
					db.Dispose()
					da.Dispose()
				End Try

				' On failure the unfiltered item is returned without ApplyLinq, since there is no
				' table to filter.
				If Not cacheItem.Success Then
					Return cacheItem
				End If

			End If

			' The handler receives the cached, truncated item rather than the filtered copy.
			If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

			Return cacheItem.ApplyLinq(IsActive, SupplierTypeID)

		Finally 'to manage the hourglass
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class

Public Class CacheExpiry

End Class
Partial Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property DBSearchText As String

	Public Property IsActive As Boolean

	Public Property SupplierTypeID As Integer?

	''' <summary>
	''' The list is rebuilt on each read from the three criteria, and the names must match the
	''' procedure's parameters.
	''' </summary>
	Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
		Dim listparams As New List(Of SqlParameter)
			listparams.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
			listparams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
			listparams.Add(ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.Input, SupplierTypeID))
			Return listparams
		End Get
	End Property

	Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
		Dim listparams As New List(Of SqlParameter)
			listparams.AddRange(Me.SQLParameters)
			Return listparams
		End Get
	End Property

	Public Sub New() : End Sub

	Public Sub New(DBSearchText As String, IsActive As Boolean, SupplierTypeID As Integer?)
		Me.DBSearchText = DBSearchText
		Me.IsActive = IsActive
		Me.SupplierTypeID = SupplierTypeID
	End Sub

	Public Overloads Function ApplyLinq(IsActive As Boolean, SupplierTypeID As Integer?) As CacheItem
		' The constructor copies the cached criteria, then the initializer replaces IsActive and
		' SupplierTypeID with the requested values so the filter below uses them.
		Dim filteredCacheItem As New CacheItem(DBSearchText, Me.IsActive, Me.SupplierTypeID) With {
			.IsActive = IsActive,
			.SupplierTypeID = SupplierTypeID,
			.CacheItemID = Me.CacheItemID,
			.CacheExpiryMins = Me.CacheExpiryMins,
			.ExpiryDateTime = Me.ExpiryDateTime,
			.ProcName = Me.ProcName,
			.RootName = Me.RootName
		}

		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			Dim rows As IEnumerable(Of DataRow)
			Try
				' IsActive False keeps all rows rather than only inactive ones, and a Nothing
				' SupplierTypeID keeps every type.
				rows = From row In MasterData
					Where (Not filteredCacheItem.IsActive OrElse
					(filteredCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
					(filteredCacheItem.SupplierTypeID Is Nothing OrElse
					(filteredCacheItem.SupplierTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SUPPLIERTYPEID) = filteredCacheItem.SupplierTypeID))
					Select row
			Catch e As Exception
				Throw New Exception("Linq filtering exception for Supplier_List", e)
			End Try
			' CopyToDataTable throws on an empty sequence, so when nothing matches the result is
			' an empty schema copy of the cached table.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				filteredCacheItem.MasterData = rows.CopyToDataTable()
			Else
				filteredCacheItem.MasterData = MasterData.Clone
			End If
		Else
			filteredCacheItem.MasterData = MasterData.Copy()
		End If
		Return filteredCacheItem
	End Function

End Class
''' <summary>
''' These are the column names that ApplyLinq reads from MasterData, so they must match the
''' procedure's result columns.
''' </summary>
Public Module Fields
	Public ISACTIVE As String = "ISACTIVE"
	Public SUPPLIERID As String = "SUPPLIERID"
	Public SUPPLIERNAME As String = "SUPPLIERNAME"
	Public SUPPLIERTYPEID As String = "SUPPLIERTYPEID"
	Public SUPPLIERTYPENAME As String = "SUPPLIERTYPENAME"
End Module
End Namespace
