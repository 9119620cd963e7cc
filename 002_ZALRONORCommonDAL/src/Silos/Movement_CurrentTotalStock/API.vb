Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.Movement_CurrentTotalStock
''' <summary>
''' Entry point for current total stock. Each Get reuses a cached unfiltered result set or loads one
''' from usp_GetMovement_CurrentTotalStock, then filters it in memory.
''' </summary>
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	
	''' <summary>
	''' Create a new data layer API
	''' </summary>
	''' <param name="appDbCredentials">Fully populated connection credentials to the application database</param>
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	
	''' <summary>
	''' Holds the unfiltered result sets and is shared by all calls on this instance. The
	''' populate-current-stock process clears it after every run, so totals read before a run are
	''' not served afterwards.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Movement_CurrentTotalStock"
	
	''' <summary>
	''' Retrieve an existing cache item
	''' </summary>
	''' <param name="DBSearchText">Corresponds to same SQL parameter name in proc usp_GetMovement_CurrentTotalStock</param>
	''' <param name="HasUnAllocatedStock">Corresponds to same SQL parameter name in proc usp_GetMovement_CurrentTotalStock. Also used for filtering after retrieval from SQL proc.</param>
	''' <param name="LocationID">Corresponds to same SQL parameter name in proc usp_GetMovement_CurrentTotalStock</param>
	''' <param name="ProductID">Corresponds to same SQL parameter name in proc usp_GetMovement_CurrentTotalStock</param>
	''' <param name="ProductTypeID">Corresponds to same SQL parameter name in proc usp_GetMovement_CurrentTotalStock</param>
	''' <returns>Cache item instance if call to db proc was successful; Otherwise the instance will contain the properties and error information to diagnose any problems.</returns>
	Public Function [Get](Optional DBSearchText As String = Nothing, Optional HasUnAllocatedStock As Boolean = Nothing, Optional LocationID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing) As CacheItem
		Dim lookup = New CacheItem(DBSearchText, HasUnAllocatedStock, LocationID, ProductID, ProductTypeID)
		Dim cacheKey As String = Nothing
		' Updated on every call, including calls answered from cache.
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			Dim itemToRemove As CacheItem
			' Expired items are taken out before the search below.
			For pass As Integer = 1 To CacheItemList.Count
				If CacheItemList.TryTake(itemToRemove) AndAlso itemToRemove.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemToRemove)
			Next
			
			'--------------------------------------------------------------------------------
			' Check cache for the most recent, non-expired, exact match result set
			'--------------------------------------------------------------------------------
			For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
				' A truncated result set holds only the first MaxRows rows. It is reused only when
				' all five parameters match exactly, because filtering it further could miss rows
				' past the cut.
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) _
						AndAlso GeneralHelpers.ExactMatch(item.HasUnAllocatedStock, HasUnAllocatedStock) _
						AndAlso GeneralHelpers.ExactMatch(item.LocationID, LocationID) _
						AndAlso GeneralHelpers.ExactMatch(item.ProductID, ProductID) _
						AndAlso GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
						
						lookup = item
						Exit For
					End If
				Else
					' A full result set is reused when DBSearchText matches and each filter the
					' item was loaded with equals the request. A filter the item left unset means
					' its rows cover every value, and ApplyLinq narrows them later.
					If item.DBSearchText <> DBSearchText Then Continue For
					If item.HasUnAllocatedStock AndAlso item.HasUnAllocatedStock <> HasUnAllocatedStock Then Continue For
					If item.LocationID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(item.LocationID, LocationID) = False Then Continue For
					If item.ProductID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(item.ProductID, ProductID) = False Then Continue For
					If item.ProductTypeID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) = False Then Continue For
					
					lookup = item
					Exit For
				End If
			Next
			
			'--------------------------------------------------------------------------------
			' Single result set loaded from underlying table for subsequent Linq filtering
			'--------------------------------------------------------------------------------
			If lookup.MasterData Is Nothing Then
				' The load time in ticks becomes the id that CacheExists looks up.
				lookup.CacheItemID = Date.Now.Ticks
				lookup.ProcName = "usp_GetMovement_CurrentTotalStock"
				lookup.RootName = "Movement_CurrentTotalStock"
				lookup.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
				' Timeout, expiry and row limit are configured per proc in DataLayer.
				lookup.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_CurrentTotalStock)
				lookup.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_CurrentTotalStock)
				lookup.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_CurrentTotalStock)
				
				Dim conn = New Connection()
				Dim sqlCommand As SqlCommand
				Dim adapter = New SqlDataAdapter()
				Dim dt = New DataTable()
				Dim commenced = DateTime.Now.Ticks
				lookup.Parameters = lookup.SQLParameters
				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					sqlCommand = New SqlCommand() With {
						.Connection = conn.Conn,
						.CommandType = System.Data.CommandType.StoredProcedure,
						.CommandTimeout = lookup.QueryTimeout,
						.CommandText = lookup.ProcName
					}
					sqlCommand.Parameters.AddRange(lookup.SQLParameters.ToArray)
					adapter.SelectCommand = sqlCommand
					' BeginLoadData suspends notifications and constraint checks while Fill runs.
					' EndLoadData turns them back on.
					dt.BeginLoadData()
					adapter.Fill(dt)
					dt.EndLoadData()
					' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept,
					' and IsMaxRows makes later lookups require an exact match.
					If dt.Rows.Count > lookup.MaxRows Then
						lookup.IsMaxRows = True
						dt = dt.AsEnumerable.Take(lookup.MaxRows).CopyToDataTable
					End If
					lookup.MasterData = dt
					' Only reached after a successful fill, so failed loads are never cached.
					CacheItemList.Add(lookup)
					lookup.Finalise(cacheKey, commenced)
				Catch ex As SqlException
					lookup.Finalise(cacheKey, commenced, , , ex)
				Catch exAny As Exception
					lookup.Finalise(cacheKey, commenced, , exAny)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try
				
				' On failure the unfiltered item is returned with its error information, and no
				' filtering is attempted.
				If Not lookup.Success Then Return lookup
			End If
			
			'--------------------------------------------------------------------------------
			' Apply Linq filtering to return a discrete result set from underlying table
			'--------------------------------------------------------------------------------
			If lookup.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(lookup)
			' ApplyLinq builds a new item and table, so callers do not change the cached
			' MasterData.
			Return lookup.ApplyLinq(HasUnAllocatedStock, LocationID, ProductID, ProductTypeID)
		Finally
			' Runs on every return path, including cache hits where the hourglass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
	
	''' <summary>
	''' Check if a cache item exists
	''' </summary>
	''' <param name="id">ID returned from a previous call to the Get function.</param>
	''' <returns>true if an item exists in the cache for the corresponding id; Otherwise false</returns>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item carries this id.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property
End Class
End Namespace
