' Serves DBSchedule rows from an in-memory cache and queries the stored procedure only when no
' live cached item can answer the request. Get first drops expired items and then looks for a
' cached item that fits the requested IDs, checking items in order of latest expiry. On a miss it
' loads, caps and caches a fresh table. It then returns a filtered copy built by
' CacheItem.ApplyLinq. Every call on one API instance shares the cache list, and the RENNONOR
' callbacks show and hide an hourglass and report truncated results.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.DBSchedule

Public Class API



    ''' <summary>
    ''' Supplies server, database and login for the connection opened on each cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials


    Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub


    ''' <summary>
    ''' Holds only items whose fill finished, because failed queries skip the Add below.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBSchedule"


    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get

            ' Count = 1 means that both a missing ID and two items sharing one tick value give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1

        End Get
    End Property

    Public Function [Get](Optional ScheduleID As Int32? = Nothing,
                            Optional SchedulerID As Int32? = Nothing) As CacheItem

        Dim currentItem = New CacheItem(ScheduleID, SchedulerID)

        Dim msg As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' The count is taken once before the loop, so each original item is taken and re-added
            ' at most once and re-added items are not taken again. The expired ones are simply not
            ' put back.
            Dim purgeCount As Int32 = CacheItemList.Count

            For purgeIndex = 1 To purgeCount

                Dim takenItem As CacheItem = Nothing

                If Not CacheItemList.TryTake(takenItem) Then Exit For

                If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)

            Next

            For Each itm In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A truncated item serves only a request whose two IDs both pass ExactMatch, since
                ' its rows may be incomplete. An untruncated item whose ID is Nothing accepts any
                ' requested value for that ID, because ApplyLinq narrows the rows afterwards.
                If itm.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(itm.ScheduleID, ScheduleID) AndAlso
                    GeneralHelpers.ExactMatch(itm.SchedulerID, SchedulerID) Then

                        currentItem = itm
                        Exit For

                    End If

                Else

                    If itm.ScheduleID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(itm.ScheduleID, ScheduleID) Then

                        Continue For

                    End If

                    If itm.SchedulerID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(itm.SchedulerID, SchedulerID) Then

                        Continue For

                    End If


                    currentItem = itm
                    Exit For

                End If

            Next


            ' A new item still has no MasterData, so reaching this point means the cache had no
            ' usable entry.
            If currentItem.MasterData Is Nothing Then

                ' The current tick count acts as the cache key that CacheExists looks up.
                currentItem.CacheItemID = Date.Now.Ticks

                currentItem.ProcName = "usp_System_GetDBSchedule"

                currentItem.RootName = "DBSchedule"

                currentItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

                currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBSchedule)

                currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBSchedule)

                currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBSchedule)

                Dim connectionProvider = New Connection()

                Dim adapter = New SqlDataAdapter()

                Dim table = New DataTable()

                Dim queryStartTicks As Int64 = Date.Now.Ticks

                currentItem.Parameters = currentItem.SQLParameters


                Try


                    RENNONOR.ShowDALHourGlass?.Invoke()

                    connectionProvider.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    Dim command = New SqlCommand() With {
                        .Connection = connectionProvider.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = currentItem.QueryTimeout,
                        .CommandText = currentItem.ProcName
                    }

                    command.Parameters.AddRange(currentItem.SQLParameters.ToArray())

                    adapter.SelectCommand = command

                    table.BeginLoadData()

                    adapter.Fill(table)

                    table.EndLoadData()

                    Dim rowCount = table.Rows.Count

                    ' For example, MaxRows 500 and 650 returned rows keep the first 500 and set
                    ' IsMaxRows, which limits reuse to exact-ID requests.
                    If rowCount > currentItem.MaxRows Then

                        currentItem.IsMaxRows = True

                        table = table.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable()

                    End If


                    currentItem.MasterData = table

                    ' The item is added before Finalise, so a fill that throws never reaches the
                    ' cache.
                    CacheItemList.Add(currentItem)

                    currentItem.Finalise(msg, queryStartTicks)

                Catch ex As SqlClient.SqlException

                    currentItem.Finalise(msg, queryStartTicks, , , ex)

                Catch ex As Exception

                    currentItem.Finalise(msg, queryStartTicks, , ex)

                Finally

                    connectionProvider?.CloseConn()
                    connectionProvider.Dispose()
                    adapter.Dispose()

                End Try

                ' A failed query is returned unfiltered and skips the truncation callback.
                If currentItem.Success = False Then

                    Return currentItem

                End If

            End If

            If currentItem.IsMaxRows Then

                RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

            End If

            ' Callers get a new filtered item, while the cached instance keeps the full table.
            Return currentItem.ApplyLinq(ScheduleID, SchedulerID)

        Finally

            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try


    End Function

End Class
End Namespace
