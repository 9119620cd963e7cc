' Fetches the database server's local date and time through usp_System_GetLocalDateTime and keeps
' the result in an in-memory cache. Get first purges expired items and returns the remaining item
' with the latest expiry if one exists. Otherwise it builds a new CacheItem with the configured
' timeout, expiry and row limit, fills a DataTable, trims it to the row limit, adds the item to
' the cache and finalises it. A failed query returns at once without the max-rows callback, and
' the hide-hourglass callback runs in the outer Finally on every path.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.LocalDateTime
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Exists "

    Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Add To Cache "

    ''' <summary>
    ''' Only Get adds to this list, after a successful fill, and the purge at the start of Get
    ''' removes expired entries.
    ''' </summary>
    Friend Property CacheItemList() As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "LocalDateTime"

#End Region

#Region " Get "

    Public Function [Get]() As CacheItem
        Dim result As New CacheItem
        Dim ErrorDescription As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Purge expired cache.
            For n = 1 To CacheItemList.Count
                Dim expired As CacheItem = Nothing
                ' The loop bound is read once, so each original item is taken exactly once and
                ' only unexpired ones are put back. For example, with three items of which one has
                ' expired, two remain afterwards and re-added items are not visited again.
                If CacheItemList.TryTake(expired) AndAlso expired.ExpiryDateTime > Date.Now Then CacheItemList.Add(expired)
            Next

            ' Return any relevant valid cache result.
            For Each cacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Because the ordering is by descending expiry, the first item is the one that
                ' stays valid longest.
                result = cacheItem
                Exit For
            Next

            ' If no entries, then create new record.
            If result.MasterData Is Nothing Then
                ' Ticks give a time-based ID that CacheExists can later match.
                result.CacheItemID = Date.Now.Ticks
                result.ProcName = "usp_System_GetLocalDateTime"
                result.RootName = "LocalDateTime"
                result.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetLocalDateTime)
                result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetLocalDateTime)
                result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetLocalDateTime)

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adp As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim OperationStartTime As Long = Date.Now.Ticks

                ' The procedure takes no parameters, so this is an empty list.
                result.Parameters = result.SQLParameters
                Try
                    ' Shown only on a cache miss, while the hide in the outer Finally also runs on
                    ' cache hits.
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' connect.
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlClient.SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = result.QueryTimeout
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    adp.SelectCommand = cmd

                    ' fill dataset.
                    dt.BeginLoadData()
                    adp.Fill(dt)
                    dt.EndLoadData()

                    ' check for exceeding max rows.
                    Dim totalRows As Integer = dt.Rows.Count
                    ' MaxRows is nullable, so when it is Nothing the comparison yields Nothing and
                    ' no trimming happens. With 5 rows and MaxRows 3, the first 3 rows are kept
                    ' and IsMaxRows becomes True.
                    If totalRows > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                    End If

                    ' update result.
                    result.MasterData = dt
                    ' The same object is cached and returned, so anything Finalise sets on it is
                    ' also seen by later cache hits. An exception thrown before this line leaves
                    ' nothing cached.
                    CacheItemList.Add(result)

                    ' no error, finalise result.
                    result.Finalise(ErrorDescription,
                                    OperationStartTime)

                Catch sqlEx As SqlClient.SqlException
                    ' SQL error, finalise result.
                    result.Finalise(ErrorDescription,
                                    OperationStartTime,
                                    sqlException:=sqlEx)

                Catch ex As Exception
                    ' Non-SQL error, finalise result.
                    result.Finalise(ErrorDescription,
                                    OperationStartTime,
                                    exception:=ex)

                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                    adp.Dispose()
                End Try
                ' A failed result skips the max-rows handler and goes straight back to the caller.
                If result.Success = False Then
                    Return result
                End If
            End If
            ' If max rows were exceeded, raise to higher level.
            If result.IsMaxRows Then
                ' Also runs on a cache hit when the cached item was trimmed, so each such Get
                ' raises it again.
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            Return result
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region


End Class
End Namespace
