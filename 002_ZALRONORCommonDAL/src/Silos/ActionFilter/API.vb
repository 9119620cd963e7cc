' Serves action-filter master data from an in-memory cache, loading it with usp_GetActionFilter
' when no unexpired entry is held. Get first prunes expired items, then returns the item with the
' latest expiry. If none is left, it builds a new CacheItem, fills it from the database, adds it
' to CacheItemList on success and finalises it through ProcResult's logging. Hourglass and
' max-rows callbacks on RENNONOR are invoked around this work.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Constants.Enums

Namespace Silos.ActionFilter
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ActionFilter"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has that ID; duplicates or no match give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem
            Dim cache As New CacheItem

            Dim user As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Remove any expired entries from the cache
                Dim expiryCutoff As DateTime = DateTime.Now
                Dim taken As CacheItem = Nothing
                ' Takes each of the Count items once and puts back only those expiring after the
                ' cutoff; with the collection's default queue ordering, the survivors keep their
                ' original order.
                For index As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > expiryCutoff Then CacheItemList.Add(taken)
                Next

                ' Get the entry with the latest expiry (if one exists)
                For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    cache = item
                    Exit For
                Next

                ' Populate Data from DB if not in cache
                If cache.MasterData Is Nothing Then
                    ' The current tick count becomes the ID that CacheExists looks up.
                    cache.CacheItemID = Date.Now.Ticks
                    cache.ProcName = "usp_GetActionFilter"
                    cache.RootName = "ActionFilter"
                    cache.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetActionFilter)
                    cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetActionFilter)
                    cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetActionFilter)

                    Dim conn As New Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTimer = Date.Now.Ticks

                    cache.Parameters = cache.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        sqlCmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cache.QueryTimeout,
                            .CommandText = cache.ProcName
                        }
                        sqlCmd.Parameters.AddRange(cache.SQLParameters.ToArray)

                        da.SelectCommand = sqlCmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' E.g. MaxRows 500 with 730 returned rows keeps the first 500 and sets
                        ' IsMaxRows, which later triggers HandleDALIsMaxRows.
                        If cache.MaxRows IsNot Nothing AndAlso dt.Rows.Count > cache.MaxRows Then
                            cache.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cache.MaxRows).CopyToDataTable
                        End If

                        cache.MasterData = dt
                        ' Only a fully loaded table reaches the list; on failure the item is
                        ' returned without being cached, so the next Get tries the database again.
                        CacheItemList.Add(cache)
                        cache.Finalise(user, startTimer)
                    Catch sqlException As SqlClient.SqlException
                        cache.Finalise(user, startTimer, Nothing, Nothing, sqlException)
                    Catch ex As Exception
                        cache.Finalise(user, startTimer, Nothing, ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' Failed loads return before the max-rows callback, carrying the error details
                    ' Finalise recorded.
                    If Not cache.Success Then Return cache
                End If

                If cache.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cache)
                End If

                Return cache
            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was not invoked.
                RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function

    End Class
End Namespace
