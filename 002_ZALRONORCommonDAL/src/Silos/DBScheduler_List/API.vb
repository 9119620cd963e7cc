' Serves the scheduler list from an in-memory cache and runs its parameterless stored procedure
' only when no live item remains. Get drops expired items and reuses the remaining item with the
' latest expiry. Otherwise it loads the table, caps it at MaxRows and caches it. Unlike DBSchedule
' it returns the cached instance itself, so callers share its MasterData.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.DBScheduler_List

Public Class API



    ''' <summary>
    ''' Supplies server, database and login for the connection opened on each cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials


    Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub


    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBScheduler_List"


    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get

            ' Count = 1 means that both a missing ID and two items sharing one tick value give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1

        End Get
    End Property

    Public Function [Get]() As CacheItem

        Dim currentItem = New CacheItem()

        Dim msg As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' The count is taken once, so each original item is rotated at most once and expired
            ' items are not re-added.
            Dim purgeCount As Int32 = CacheItemList.Count

            For purgeIndex = 1 To purgeCount

                Dim takenItem As CacheItem = Nothing

                If Not CacheItemList.TryTake(takenItem) Then Exit For

                If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)

            Next

            ' With no filters, any unexpired item can serve the call. The first one in order of
            ' latest expiry is used.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                currentItem = cachedItem
                Exit For

            Next


            ' MasterData is still Nothing only when no cached item was found.
            If currentItem.MasterData Is Nothing Then

                currentItem.CacheItemID = Date.Now.Ticks

                currentItem.ProcName = "usp_System_GetDBScheduler_List"

                currentItem.RootName = "DBScheduler_List"

                currentItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

                currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)

                currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)

                currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)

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

                    ' For example, MaxRows 200 and 230 rows keep the first 200 and set IsMaxRows
                    ' for the callback below.
                    If rowCount > currentItem.MaxRows Then

                        currentItem.IsMaxRows = True

                        table = table.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable()

                    End If


                    currentItem.MasterData = table

                    ' Cached only after a successful fill. An exception skips this Add.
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

                ' A failed query is returned without the truncation callback.
                If currentItem.Success = False Then

                    Return currentItem

                End If

            End If

            If currentItem.IsMaxRows Then

                RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

            End If

            ' Returns the shared cached object, not a copy, so changes made by a caller affect
            ' later hits.
            Return currentItem

        Finally

            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try


    End Function

End Class
End Namespace
