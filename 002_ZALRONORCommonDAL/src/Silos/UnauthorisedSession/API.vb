Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Namespace Silos.UnauthorisedSession
    Public Class API
        ''' <summary>
        ''' Connection details passed to OpenConn on every cache miss. They are fixed for the life
        ''' of this instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared store of fetched results for this silo. Get removes expired items from it and
        ''' adds each new fetch to it. CacheExists reads it.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "UnauthorisedSession"

        ''' <summary>
        ''' Default indexer. It is true only when exactly one cached item has this ID. IDs come from
        ''' DateTime.Now.Ticks, so a zero or duplicate count gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return CacheItemList.
                    Where(Function(item) item.CacheItemID = id).
                    Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Serves the unauthorised-session table from the cache, or runs the stored procedure when
        ''' no cached item exists. No filtering takes place.
        ''' </summary>
        Public Function [Get]() As CacheItem
            Dim cacheItem As New CacheItem

            Dim notUsed As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' The upper bound is evaluated once. Each item present at the start is therefore
                ' taken once, and it is re-added only if it has not yet expired. Example: three
                ' items, one expired, leave two in the list.
                For n = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Picks the item with the latest expiry. If the list is empty, cacheItem stays the
                ' new instance whose MasterData is Nothing, which forces a fetch.
                For Each latestItem As CacheItem In
                    CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    cacheItem = latestItem
                    Exit For
                Next

                If cacheItem.MasterData Is Nothing Then

                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.ProcName = "usp_Permissions_GetUnauthorisedSession"
                    cacheItem.RootName = "UnauthorisedSession"
                    cacheItem.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetUnauthorisedSession)
                    cacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetUnauthorisedSession)
                    cacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetUnauthorisedSession)
                    Dim dataConnection As New Connection
                    Dim sqlCommand As SqlCommand
                    Dim dataAdapter As New SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim startTicks As Int64 = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        ' The hourglass is hidden by the outer Finally, which also runs on cache
                        ' hits where it was never shown.
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        dataConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        sqlCommand = New SqlCommand With {
                            .Connection = dataConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                            }

                        ' SQLParameters builds a new list on each read, so these are separate
                        ' objects from the ones stored in Parameters.
                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray())

                        dataAdapter.SelectCommand = sqlCommand

                        dataTable.BeginLoadData()

                        dataAdapter.Fill(dataTable)

                        dataTable.EndLoadData()

                        Dim fetchSize As Integer = dataTable.Rows.Count

                        ' MaxRows is nullable. When it is Nothing, the comparison gives Nothing,
                        ' and If treats that as false. Example: with 120 rows and MaxRows 100, the
                        ' first 100 are kept and IsMaxRows is set.
                        If fetchSize > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True

                            dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = dataTable

                        ' The item is cached before Finalise runs, so the later Get calls see it
                        ' in whatever state Finalise leaves.
                        CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(notUsed, startTicks, Nothing, Nothing, Nothing)

                    Catch sqlException As SqlException
                        ' SqlException is caught before Exception because it derives from it. Each
                        ' type goes to its own Finalise argument.
                        cacheItem.Finalise(notUsed, startTicks, Nothing, Nothing, sqlException)
                    Catch exception As Exception
                        cacheItem.Finalise(notUsed, startTicks, Nothing, exception, Nothing)
                    Finally
                        ' Runs on success and on failure, so the connection is closed and the
                        ' adapter disposed either way.
                        If dataConnection IsNot Nothing Then dataConnection.CloseConn()
                        dataConnection.Dispose()
                        dataAdapter.Dispose()
                    End Try

                    ' A failed fetch returns here and skips the max-rows handler.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If
                End If

                ' IsMaxRows stays on the cached item, so the handler fires on every Get that
                ' serves that item.
                If cacheItem.IsMaxRows Then
                    Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' Returns the cached instance itself, so the caller shares its MasterData table
                ' with the cache.
                Return cacheItem

            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
