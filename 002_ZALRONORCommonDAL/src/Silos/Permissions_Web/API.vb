' Serves web permission rows for a database user and an optional role from an in-memory cache, and
' runs usp_Permissions_GetPermissions_Web only on a miss. Get first drops expired entries from
' CacheItemList, then scans the rest, latest expiry first. A cached entry must always pass
' ExactMatch on DBUserID, because only UserRoleID is filtered later. On a miss it fills a new
' CacheItem from the database, cuts it at MaxRows and caches it. The chosen entry is narrowed by
' ApplyLinq, so callers get a filtered copy of the cached table.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Logging

Namespace Silos.Permissions_Web

Public Class API
#Region "Public"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Permissions_Web"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID, so both no match and duplicate IDs give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)

        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get"
    Public Function [Get](Optional DBUserID? As Integer = Nothing, Optional UserRoleID? As Integer = Nothing) As CacheItem
        Dim result As New CacheItem(DBUserID, UserRoleID)
        Dim errString As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Cycles each entry present at the start through the collection once and re-adds it
            ' only if it has not expired, so stale entries are gone before the search.
            For i = 1 To CacheItemList.Count
                Dim cacheItemx As CacheItem = Nothing
                If CacheItemList.TryTake(cacheItemx) AndAlso cacheItemx.ExpiryDateTime > DateTime.Now Then
                    CacheItemList.Add(cacheItemx)
                End If
            Next
            ' Entries expiring latest are tried first, so the freshest suitable entry wins.
            For Each item In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
                ' A truncated entry needs both IDs to pass ExactMatch, since rows beyond MaxRows
                ' were cut and filtering it for another role could miss rows.
                If item.IsMaxRows Then
                    If ExactMatch(item.DBUserID, DBUserID) AndAlso ExactMatch(item.UserRoleID, UserRoleID) Then
                        result = item
                        Exit For
                    End If
                Else
                    ' DBUserID is never filtered after fetching, so an entry fetched for another
                    ' user can't be reused.
                    If Not ExactMatch(item.DBUserID, DBUserID) Then
                        Continue For
                    End If
                    ' An entry fetched without a UserRoleID suits any role, because ApplyLinq
                    ' filters it afterwards; an entry fetched for a role must pass ExactMatch.
                    Dim x = item.UserRoleID
                    If x.HasValue Then
                        If Not ExactMatch(item.UserRoleID, UserRoleID) Then
                            Continue For
                        End If
                    End If
                    result = item
                    Exit For
                End If
            Next
            ' No cached entry was chosen, so result is still the item built from the request, and
            ' the procedure runs with both IDs.
            If result.MasterData Is Nothing Then
                result.CacheItemID = DateTime.Now.Ticks
                result.ProcName = "usp_Permissions_GetPermissions_Web"
                result.RootName = "Permissions_Web"
                result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetPermissions_Web)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetPermissions_Web)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetPermissions_Web)
                Dim conn As New Connection()
                Dim da As New SqlDataAdapter()
                Dim dt As New DataTable()
                Dim procStartTicks = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    Dim cmd = New SqlCommand With
                                {
                                    .Connection = conn.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = result.QueryTimeout,
                                    .CommandText = result.ProcName
                                }
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount = dt.Rows.Count
                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                    ' only the first 500 rows are kept.
                    If rowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()
                    End If
                    result.MasterData = dt
                    ' The entry is stored before Finalise runs, and later requests reuse this same
                    ' object.
                    CacheItemList.Add(result)
                    result.Finalise(errString, procStartTicks, Nothing, Nothing, Nothing)
                Catch ex As SqlException
                    result.Finalise(errString, procStartTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(errString, procStartTicks, Nothing, ex, Nothing)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' On failure the unfiltered item is returned as is, which skips the max-rows hook
                ' and ApplyLinq.
                If Not result.Success Then
                    Return result
                End If
            End If
            If result.IsMaxRows Then
                If RENNONOR.HandleDALIsMaxRows IsNot Nothing Then
                    ' The hook receives the whole cached entry, not the filtered copy returned
                    ' below.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If
            End If
            Return result.ApplyLinq(UserRoleID)
        Finally
            ' Runs on every exit, including cache hits and failure returns, although the indicator
            ' is shown only on the database path.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region
End Class
End Namespace
