' Returns the contact list for up to four filters, serving it from an in-memory cache of earlier
' stored-procedure results when it can. Each call first drops expired entries, then looks for a
' cached entry that covers the request. A truncated entry is used only on an exact filter match; a
' complete entry is used when every filter it set equals the request's. On a miss the procedure
' runs, the rows are capped at MaxRows and the new entry is cached. The chosen entry is then
' narrowed by ApplyLinq, which returns a new item and leaves the cached table as it is.
Imports System.Collections.Concurrent

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Contact_SimpleList
Public Class API

#Region " Instantiation and configuration settings "
	''' <summary>
	''' Every loaded result is kept here until its ExpiryDateTime passes; Get trims it and searches
	''' it on each call.
	''' </summary>
	Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "Contact_SimpleList"

	Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Public methods and functions "
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True only when exactly one cached item has this ID, so no match and duplicate IDs both give
	''' False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList
				Where item.CacheItemID = id
				).Count = 1
		End Get
	End Property

	Public Function [Get](Optional ClientID As Int32? = Nothing _
		, Optional ContactID As Int32? = Nothing _
		, Optional IsActive As Boolean = False _
		, Optional SupplierID As Int32? = Nothing _
		) As CacheItem
		Dim cacheItem As New CacheItem(ClientID, ContactID, IsActive, SupplierID)
		Dim errMessage As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now

		Try
			' Runs once per item counted at the start: each item is taken out and re-added only if
			' it has not expired. With 3 items of which one has expired, 2 remain afterwards.
			For n = 1 To CacheItemList.Count
				Dim remove As CacheItem = Nothing
				If CacheItemList.TryTake(remove) AndAlso remove.ExpiryDateTime > Date.Now Then CacheItemList.Add(remove)
			Next

			' Entries that expire last are tried first, so the freshest suitable entry wins.
			For Each item In From i In CacheItemList
					Order By i.ExpiryDateTime Descending

				' A truncated entry lacks the rows beyond MaxRows, so narrowing it could miss
				' rows; it is reused only when all four filters are identical.
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.ClientID, ClientID) _
							AndAlso GeneralHelpers.ExactMatch(item.ContactID, ContactID) _
							AndAlso GeneralHelpers.ExactMatch(item.IsActive, IsActive) _
							AndAlso GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) _
						Then
						cacheItem = item
						Exit For
					End If
				Else
					' For a complete entry, a filter it left empty holds every value of that
					' field, so any request value fits. For example, an entry loaded with only
					' ClientID 5 serves ClientID 5 with ContactID 9, but not ClientID 6.
					If item.ClientID.HasValue _
							AndAlso Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) _
						Then
						Continue For
					End If

					If item.ContactID.HasValue _
							AndAlso Not GeneralHelpers.ExactMatch(item.ContactID, ContactID) _
						Then
						Continue For
					End If

					' An entry with IsActive False holds active and inactive rows and so serves
					' both; one with True serves only True requests.
					If item.IsActive AndAlso item.IsActive <> IsActive Then
						Continue For
					End If

					If item.SupplierID.HasValue _
							AndAlso Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) _
						Then
						Continue For
					End If

					cacheItem = item
					Exit For
				End If
			Next

			' No entry matched, so the item built from the request still has no MasterData and
			' must be loaded from the database.
			If cacheItem.MasterData Is Nothing Then
				cacheItem.CacheItemID = Date.Now.Ticks
				cacheItem.ProcName = "usp_GetContact_SimpleList"
				cacheItem.RootName = "Contact_SimpleList"
				cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact_SimpleList)
				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact_SimpleList)
				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact_SimpleList)

				Dim oConn As New Connection
				Dim oCmd As SqlClient.SqlCommand
				Dim oDataAdapter As New SqlClient.SqlDataAdapter
				Dim CachedTable As New DataTable
				Dim queryStartDateTime As Long = Date.Now.Ticks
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
					' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
					' IsMaxRows is set.
					If RowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = True
						CachedTable = (From row In CachedTable.AsEnumerable).Take(cacheItem.MaxRows).CopyToDataTable()
					End If

					cacheItem.MasterData = CachedTable

					' Only a fill that got this far without throwing is added to the cache.
					CacheItemList.Add(cacheItem)

					cacheItem.Finalise(errMessage, queryStartDateTime, Nothing, Nothing, Nothing)
				Catch spex As SqlClient.SqlException
					' Errors are handed to Finalise instead of being thrown; callers learn of them
					' through Success on the returned item.
					cacheItem.Finalise(errMessage, queryStartDateTime, Nothing, Nothing, spex)
				Catch ex As Exception
					cacheItem.Finalise(errMessage, queryStartDateTime, Nothing, ex, Nothing)
				Finally
					oConn?.CloseConn()
					oConn.Dispose()
					oDataAdapter.Dispose()
				End Try

				' A failed load is returned as is, without filtering.
				If Not cacheItem.Success Then Return cacheItem
			End If

			' The handler runs for truncated results whether they came from the cache or from a
			' fresh load.
			If cacheItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
			End If

			Return cacheItem.ApplyLinq(ClientID, ContactID, IsActive, SupplierID)
		Finally
			' Runs on every exit, including cache hits where the hourglass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

#End Region

End Class
End Namespace
