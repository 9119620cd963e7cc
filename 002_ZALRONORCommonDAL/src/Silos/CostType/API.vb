' Returns the full cost type list, keeping each loaded result in an in-memory cache until it
' expires. No filters exist, so any unexpired entry can serve a request. Each call drops expired
' entries and takes the one expiring last. If the cache is empty, the call runs the stored
' procedure with no arguments, caps the rows at MaxRows and caches the result. Load errors go to
' Finalise and come back on the returned item rather than being thrown.
Imports System.Collections.Concurrent

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.CostType
Public Class API

#Region " Instantiation and configuration settings "
	Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "CostType"

	Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Public methods and functions "
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList
				Where item.CacheItemID = id
				).Count = 1
		End Get
	End Property

	Public Function [Get]() As CacheItem
		Dim cacheItem As New CacheItem()
		Dim errMessage As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now

		Try
			' Takes out each item counted at the start and re-adds only those not yet expired.
			For n = 1 To CacheItemList.Count
				Dim remove As CacheItem = Nothing
				If CacheItemList.TryTake(remove) AndAlso remove.ExpiryDateTime > Date.Now Then CacheItemList.Add(remove)
			Next

			' With no filters to compare, the first item in descending expiry order is used as is.
			For Each item In From i In CacheItemList
					Order By i.ExpiryDateTime Descending
				cacheItem = item
				Exit For
			Next

			' An empty cache leaves the new item without MasterData, which triggers the database
			' load.
			If cacheItem.MasterData Is Nothing Then
				cacheItem.CacheItemID = Date.Now.Ticks
				cacheItem.ProcName = "usp_GetCostType"
				cacheItem.RootName = "CostType"
				cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCostType)
				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCostType)
				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCostType)

				Dim oConn As New Connection
				Dim oCmd As SqlClient.SqlCommand
				Dim oDataAdapter As New SqlClient.SqlDataAdapter
				Dim CachedTable As New DataTable
				Dim queryStartDateTime As Long = Date.Now.Ticks
				' SQLParameters is empty for this type, so the procedure is called without
				' arguments.
				cacheItem.Parameters = cacheItem.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

					oCmd = New SqlClient.SqlCommand With {
						.Connection = oConn.Conn _
						, .CommandType = CommandType.StoredProcedure _
						, .CommandTimeout = cacheItem.QueryTimeout _
						, .CommandText = cacheItem.ProcName
						}
					oCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
					oDataAdapter.SelectCommand = oCmd
					CachedTable.BeginLoadData()
					oDataAdapter.Fill(CachedTable)
					CachedTable.EndLoadData()

					Dim RowCount As Integer = CachedTable.Rows.Count
					' Keeps only the first MaxRows rows when more come back and marks the item as
					' truncated.
					If RowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = True
						CachedTable = (From row In CachedTable.AsEnumerable).Take(cacheItem.MaxRows).CopyToDataTable()
					End If

					cacheItem.MasterData = CachedTable

					CacheItemList.Add(cacheItem)

					cacheItem.Finalise(errMessage, queryStartDateTime, Nothing, Nothing, Nothing)
				Catch spex As SqlClient.SqlException
					cacheItem.Finalise(errMessage, queryStartDateTime, Nothing, Nothing, spex)
				Catch ex As Exception
					cacheItem.Finalise(errMessage, queryStartDateTime, Nothing, ex, Nothing)
				Finally
					oConn?.CloseConn()
					oConn.Dispose()
					oDataAdapter.Dispose()
				End Try

				' A failed load is returned at once, with its error details set by Finalise.
				If Not cacheItem.Success Then Return cacheItem
			End If

			If cacheItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
			End If

			' The cached item itself is returned, not a copy, so changes a caller makes to its
			' MasterData also change the cache.
			Return cacheItem
		Finally
			' Runs on every exit, including cache hits where the hourglass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

#End Region

End Class
End Namespace
