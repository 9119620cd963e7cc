Imports ZALRONOR.Common.DAL.Helpers
Namespace Silos.DBUserRole_MissingSQLRole
''' <summary>
''' Serves the cached result of usp_Permissions_GetDBUserRole_MissingSQLRole, and reloads it from
''' the database when no unexpired item remains.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUserRole_MissingSQLRole"

    ''' <summary>
    ''' True only when exactly one item has this id. Ids are taken from DateTime.Now.Ticks when an
    ''' item is loaded.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList _
               Where (item.CacheItemID = id)).Count = 1
        End Get
    End Property

#Region "Get"

    Public Function [Get]() As CacheItem
        Const procedureName As String = "usp_Permissions_GetDBUserRole_MissingSQLRole"
        Const rootName As String = "DBUserRole_MissingSQLRole"
        '--------------------------------------------------------------------------------

        Dim resultCacheItem As New CacheItem

        'so that when ProcName and RootName can easily be obtained from a CacheItem
        resultCacheItem.ProcName = procedureName
        resultCacheItem.RootName = rootName
        resultCacheItem.RootDisplayName = rootName
        Dim tableName As String = Nothing

        ' Recorded before the cache lookup, so a cache hit also counts as activity.
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            'Delete expired caches first (old caches serve no purpose). 
            For n = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
            Next

            'get the newest cache item for this cache (query) which has not expired
            For Each newestItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' The item with the latest expiry wins and the loop exits after it. An empty list
                ' leaves the fresh item with no MasterData.
                resultCacheItem = newestItem
                Exit For
            Next

            ' A listed item always has MasterData, because it is only added after Fill succeeds.
            If resultCacheItem.MasterData Is Nothing Then 'no valid cache item, start retrieving data from the database
                resultCacheItem.CacheItemID = DateTime.Now.Ticks 'as MasterData =- Nothing currently no valid cache so add one: use the current datetime as a unique id for the cache. No locking is necessary as we add to a Concurrent collection
                ' The same key 21630 feeds the timeout, the expiry and the row limit.
                resultCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21630)
                resultCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(21630)
                resultCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(21630)
                Dim databaseConnection As New Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim dataAdapter As New SqlClient.SqlDataAdapter
                Dim resultTable As New DataTable
                Dim startDateTime As Long = DateTime.Now.Ticks
                ' A SqlParameter can belong to only one command's collection. The command below
                ' therefore gets a freshly built list rather than the one stored in Parameters.
                resultCacheItem.Parameters = resultCacheItem.SQLParameters

                Try
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    'Always revisit the database to retrieve cached data.
                    If Not databaseConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(databaseConnection.ConnectionError)
                    End If

                    'hardwired to use a stored procedure
                    sqlCommand = New SqlClient.SqlCommand With {.Connection = databaseConnection.Conn, _
                    .CommandType = CommandType.StoredProcedure, _
                    .CommandTimeout = resultCacheItem.QueryTimeout,
                    .CommandText = resultCacheItem.ProcName}
                    sqlCommand.Parameters.AddRange(resultCacheItem.SQLParameters.ToArray) 'add the parameters to the command object
                    dataAdapter.SelectCommand = sqlCommand

                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads. EndLoadData restores them and checks constraints.
                    resultTable.BeginLoadData()
                    dataAdapter.Fill(resultTable)
                    resultTable.EndLoadData()

                    Dim rowCount = resultTable.Rows.Count
                    'IsMaxRows is only populated from stored procedure caches
                    If rowCount > resultCacheItem.MaxRows Then
                        resultCacheItem.IsMaxRows = True
                        ' Example: MaxRows 500 and 620 rows returned keeps the first 500 and sets
                        ' IsMaxRows. If MaxRows is 0, Take yields no rows, CopyToDataTable throws,
                        ' and the general Catch records a failure.
                        resultTable = resultTable.AsEnumerable.Take(resultCacheItem.MaxRows).CopyToDataTable
                    End If
                    ' MasterData is set before the item joins the list, so readers never find a
                    ' listed item without data.
                    resultCacheItem.MasterData = resultTable

                    '*** Add the new or refreshed result to the cache collection
                    CacheItemList.Add(resultCacheItem)

                    'Build in exception handling into your DAL.  This returns useful information to the DAL caller if something goes wrong
                    resultCacheItem.Finalise(tableName, startDateTime, Nothing, Nothing, Nothing)

                Catch ex As SqlClient.SqlException
                    ' SQL errors go in the fifth argument and other errors in the fourth. A
                    ' failure before Add leaves the list unchanged.
                    resultCacheItem.Finalise(tableName, startDateTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    resultCacheItem.Finalise(tableName, startDateTime, Nothing, ex, Nothing)
                Finally
                    If databaseConnection IsNot Nothing Then databaseConnection.CloseConn()
                    databaseConnection.Dispose()
                    dataAdapter.Dispose()
                End Try

                'return error information to DAL caller
                If Not resultCacheItem.Success Then
                    ' Failed loads return here and skip the MaxRows warning.
                    Return resultCacheItem
                End If

            End If

            'Warn the user if the result has more than MaxRows rows
            If resultCacheItem.IsMaxRows Then
                ' Runs on cache hits too, so every read of a truncated result warns again.
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(resultCacheItem)
            End If

            Return resultCacheItem

        Finally
            ' Hidden in the outer Finally, so this runs even on cache hits, where the hourglass
            ' was never shown.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
