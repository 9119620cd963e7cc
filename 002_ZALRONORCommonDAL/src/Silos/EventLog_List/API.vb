' Serves event-log list queries from an in-memory cache, and calls the usp_System_GetEventLog_List
' stored procedure only when no cached item can answer. Get drops expired entries first. It then
' looks for a cached item whose criteria cover the request, and on a miss it runs the procedure
' and caches the result. Every returned result goes through CacheItem.ApplyLinq, so one broad
' cached query can answer narrower requests on the scheduled, job, schedule and scheduler filters.
Imports System.Collections.Concurrent

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.EventLog_List

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials


    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID; no match and duplicate matches
            ' both give False.
            Return CInt(CacheItemList.Where(Function(item) item.CacheItemID = id).Count) = 1
        End Get
    End Property

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Sub New(ByVal appDbCredentials As AppDBCredentials)

        CacheItemList = New BlockingCollection(Of CacheItem)()
        CacheName = "EventLog_List"

        _appDbCredentials = appDbCredentials

    End Sub


    Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal EventDate As Date? = Nothing, Optional ByVal FilterEventStatusID As Integer? = Nothing, Optional ByVal IsScheduled As Boolean = False, Optional ByVal JobID As Integer? = Nothing, Optional ByVal ScheduleID As Integer? = Nothing, Optional ByVal SchedulerID As Integer? = Nothing) As CacheItem

        Dim requestItem As CacheItem = New CacheItem(DBSearchText, EventDate, FilterEventStatusID, IsScheduled, JobID, ScheduleID, SchedulerID)
        Dim changesSinceLastRequest As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            ' Count is read once, so each item present now is taken and handled at most once. The
            ' default BlockingCollection is a FIFO queue, so re-added items go to the back. An
            ' expired item is simply not put back, which removes it.
            Dim cachedCount As Integer = CacheItemList.Count
            For i As Integer = 1 To cachedCount
                Dim outItem As CacheItem = Nothing
                If CacheItemList.TryTake(outItem) AndAlso outItem.ExpiryDateTime > DateTime.Now Then
                    CacheItemList.Add(outItem)
                End If
            Next

            ' Do we have an entry for this request in our cache, and if so, retrieve it?
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Items are checked latest expiry first, so the newest match wins. A truncated
                ' (IsMaxRows) item holds only part of its rows, so it is reused only when all
                ' seven criteria match exactly.
                If cachedItem.IsMaxRows Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.EventDate, EventDate) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterEventStatusID, FilterEventStatusID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsScheduled, IsScheduled) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ScheduleID, ScheduleID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SchedulerID, SchedulerID) Then
                        requestItem = cachedItem
                        Exit For
                    End If
                Else
                    ' An untruncated item must match search text, date and status exactly. The
                    ' other four criteria need to match only when the cached item set them,
                    ' because ApplyLinq narrows the broader result. Example: a cached item with
                    ' JobID Nothing serves a request for JobID 5, and ApplyLinq keeps the rows
                    ' with JOBID 5.
                    If cachedItem.DBSearchText <> DBSearchText Then
                        Continue For
                    End If
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.EventDate, EventDate) Then
                        Continue For
                    End If
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterEventStatusID, FilterEventStatusID) Then
                        Continue For
                    End If
                    ' A cached item with IsScheduled False covers both True and False requests;
                    ' one with True serves only True requests.
                    If cachedItem.IsScheduled AndAlso cachedItem.IsScheduled <> IsScheduled Then
                        Continue For
                    End If
                    If cachedItem.JobID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then
                        Continue For
                    End If
                    If cachedItem.ScheduleID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ScheduleID, ScheduleID) Then
                        Continue For
                    End If
                    If cachedItem.SchedulerID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SchedulerID, SchedulerID) Then
                        Continue For
                    End If

                    requestItem = cachedItem
                    Exit For
                End If
            Next

            If requestItem.MasterData Is Nothing Then

                ' Ticks give the ID that CacheExists looks up.
                requestItem.CacheItemID = DateTime.Now.Ticks
                requestItem.ProcName = "usp_System_GetEventLog_List"
                requestItem.RootName = "EventLog_List"
                requestItem.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                requestItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetEventLog_List)
                requestItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetEventLog_List)
                requestItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetEventLog_List)

                Dim conn As New Connection()
                Dim cmd As SqlClient.SqlCommand
                Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter()
                Dim dt As DataTable = New DataTable()
                Dim sqlTimer As Long = DateTime.Now.Ticks

                ' SQLParameters builds a new list on each read, so this stored list and the one
                ' added to the command below are separate lists.
                requestItem.Parameters = requestItem.SQLParameters

                Try

                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlClient.SqlCommand()
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = requestItem.QueryTimeout
                    cmd.CommandText = requestItem.ProcName

                    cmd.Parameters.AddRange(requestItem.SQLParameters.ToArray)
                    adp.SelectCommand = cmd

                    dt.BeginLoadData()

                    adp.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count

                    ' MaxRows is nullable, and with no value the comparison is not True, so
                    ' nothing is cut. Example: MaxRows 500 with 612 rows returned sets IsMaxRows
                    ' and keeps the first 500 rows.
                    If rowCount > requestItem.MaxRows Then
                        requestItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(requestItem.MaxRows.Value).CopyToDataTable
                    End If

                    requestItem.MasterData = dt
                    ' Only a completed fill is cached; any exception skips the Add and goes to
                    ' Finalise instead.
                    CacheItemList.Add(requestItem)
                    requestItem.Finalise(changesSinceLastRequest, sqlTimer, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    requestItem.Finalise(changesSinceLastRequest, sqlTimer, Nothing, Nothing, ex)
                Catch ex As Exception
                    requestItem.Finalise(changesSinceLastRequest, sqlTimer, Nothing, ex, Nothing)
                Finally
                    ' Runs on success and failure alike, releasing the connection and adapter.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adp.Dispose()
                End Try

                ' A failed query returns the unfiltered item so its error details reach the
                ' caller; nothing was cached for it.
                If Not requestItem.Success Then
                    Return requestItem
                End If
            End If
            If requestItem.IsMaxRows Then
                ' Raised for cached and fresh truncated results alike, before filtering.
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(requestItem)
            End If

            ' Apply our Linq condition where required.
            Return requestItem.ApplyLinq(IsScheduled, JobID, ScheduleID, SchedulerID)
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
