' Returns the server edition data from usp_System_GetServerEdition and keeps results in
' CacheItemList until their ExpiryDateTime passes. Each Get first drops expired entries, then
' reuses the entry with the latest expiry. It queries the database only when no cached entry has
' MasterData. A fresh result is trimmed to MaxRows, added to the cache and finalised, and any
' IsMaxRows item goes to the HandleDALIsMaxRows callback. The hourglass is shown only while
' querying but hidden on every return.
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Namespace Silos.ServerEdition
Public Class API
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ServerEdition"
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return Me.CacheItemList.Where(Function(item)item.CacheItemID = id).Count() = 1
		End Get
	End Property
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	Public Function [Get]() As CacheItem
		Dim item As New CacheItem
		Dim errorMessage As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' Counting first means each existing item is taken once and re-added only if it has
			' not expired: with 3 items, one expired, 2 remain.
			Dim pendingCount As Integer = Me.CacheItemList.Count
			For pass As Integer = 1 To pendingCount
				Dim takenItem As CacheItem = Nothing
				If Me.CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then
					Me.CacheItemList.Add(takenItem)
				End If
			Next
			' Orders by newest expiry and keeps only the first; with an empty list, item stays the
			' new empty CacheItem.
			For Each cachedItem As CacheItem In Me.CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				item = cachedItem
				Exit For
			Next
			If item.MasterData Is Nothing Then
				' Current ticks serve as the id, so each fresh query gets a new CacheItemID.
				item.CacheItemID = DateTime.Now.Ticks
				item.ProcName = "usp_System_GetServerEdition"
				item.RootName = "ServerEdition"
				item.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
				item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetServerEdition)
				item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetServerEdition)
				item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetServerEdition)
				Dim conn As New Framework.Connection
				Dim SQLCmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim data As New DataTable
				Dim startTime As Long = DateTime.Now.Ticks
				item.Parameters = item.SQLParameters
				Try
					RENNONOR.ShowDALHourGlass?.Invoke()
					conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					SQLCmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
					SQLCmd.Parameters.AddRange(item.SQLParameters.ToArray)
					adapter.SelectCommand = SQLCmd
					data.BeginLoadData()
					adapter.Fill(data)
					data.EndLoadData()
					Dim count As Integer = data.Rows.Count
					' Example: 120 rows with MaxRows 100 sets IsMaxRows and keeps the first 100;
					' if MaxRows is Nothing the comparison is not True, so nothing is cut.
					If count > item.MaxRows Then
						item.IsMaxRows = True
						data = data.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable
					End If
					item.MasterData = data
					Me.CacheItemList.Add(item)
					item.Finalise(errorMessage, startTime, Nothing, Nothing, Nothing)
				Catch ex As SqlException
					item.Finalise(errorMessage, startTime, Nothing, Nothing, ex)
				Catch ex As Exception
					item.Finalise(errorMessage, startTime, Nothing, ex, Nothing)
				Finally
					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
					adapter.Dispose()
				End Try
				' A failed query returns before the MaxRows callback, and the outer Finally still
				' hides the hourglass.
				If Not item.Success Then Return item
			End If
			' IsMaxRows is stored on the cached item, so the callback also fires on cache hits.
			If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
			Return item
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace
