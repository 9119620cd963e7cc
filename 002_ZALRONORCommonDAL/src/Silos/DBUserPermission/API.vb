' Fetches database user permission rows for an optional user name and keeps results in an
' in-memory cache of CacheItem objects. Get first drops expired items from CacheItemList. It then
' searches the remaining items, latest expiry first, for one whose user name fits the request; an
' item that was truncated needs an exact match. On a miss it runs
' usp_Permissions_GetDBUserPermission, caps the rows at MaxRows, and stores and finalises the new
' item. A failed fetch is returned without being cached. A truncated result, cached or fresh, is
' reported through HandleDALIsMaxRows, and the hourglass callbacks bracket the query.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data
Imports System.Data.SqlClient

Namespace Silos.DBUserPermission
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserPermission"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Indexer form api(id). It is True only for exactly one item with that ID, and it
                ' scans all cached items on each call.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional UserName As String = Nothing) As CacheItem
            Dim Message As String = Nothing
            ' The fresh item carries the requested UserName and is replaced only by a cached
            ' match. Later, a MasterData of Nothing is what marks a cache miss.
            Dim item As New CacheItem(UserName)
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' 1. Search for this item in the concurrent cache collection
                Dim iCacheItem As CacheItem
                Dim enumerator As Generic.IEnumerator(Of CacheItem)

                ' i. expire any outdated cached items
                enumerator = CacheItemList.ToList.GetEnumerator
                Try
                    Do While enumerator.MoveNext
                        ' If TryTake finds the collection already empty, nothing is added back.
                        If CacheItemList.TryTake(iCacheItem) AndAlso iCacheItem.ExpiryDateTime > DateTime.Now Then
                            CacheItemList.Add(iCacheItem)
                        End If
                    Loop
                Finally
                    enumerator.Dispose()
                End Try

                ' ii. retrieve the item with the latest expiry date such that it matches the current upstream parameters
                enumerator = CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime).GetEnumerator
                Try
                    Do While enumerator.MoveNext
                        iCacheItem = enumerator.Current
                        If iCacheItem.IsMaxRows Then
                            ' the cached item was truncated so we can only accept this one if there is an exact match with the current request criteria
                            If GeneralHelpers.ExactMatch(iCacheItem.UserName, UserName) Then
                                item = iCacheItem
                                Exit Do
                            End If
                        Else
                            ' we can accept this cached item if it matches the current request criteria
                            If iCacheItem.UserName = UserName Then
                                item = iCacheItem
                                Exit Do
                            End If
                        End If
                    Loop
                Finally
                    enumerator.Dispose()
                End Try

                If item.MasterData Is Nothing Then
                    ' 2. Item not obtained from the cache so get it now
                    item.CacheItemID = DateTime.Now.Ticks
                    item.ProcName = "usp_Permissions_GetDBUserPermission"
                    item.RootName = "DBUserPermission"
                    item.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
                    Dim conn As New Connection
                    Dim command As SqlCommand
                    Dim dataAdapter As New SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim start As Long = DateTime.Now.Ticks
                    item.Parameters = item.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                        command.Parameters.AddRange(item.SQLParameters.ToArray)
                        dataAdapter.SelectCommand = command
                        dataTable.BeginLoadData()
                        dataAdapter.Fill(dataTable)
                        dataTable.EndLoadData()
                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                        ' True and only the first 500 rows are kept and cached.
                        If dataTable.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If
                        item.MasterData = dataTable
                        ' The item is cached only after Fill succeeds. An exception before this
                        ' line leaves the cache unchanged.
                        CacheItemList.Add(item)
                        item.Finalise(Message, start)
                    Catch ex As SqlException
                        item.Finalise(Message, start, sqlException:=ex)
                    Catch ex As Exception
                        item.Finalise(Message, start, exception:=ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        dataAdapter.Dispose()
                    End Try
                    ' A failure returns here, so the max-rows handler never sees a failed item.
                    If item.Success = False Then Return item
                End If

                ' This also runs for cached hits, because a truncated item keeps IsMaxRows when it
                ' is reused.
                If item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                Return item

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


    End Class
End Namespace
