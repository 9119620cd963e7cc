' Loads the full job status list with usp_GetJobStatus and keeps it in an in-memory cache owned by
' each API instance. [Get] takes no filter: after dropping expired entries it reuses whichever
' live entry expires last, and only queries the database when none is left, capping the rows and
' caching them. Database exceptions are caught and passed to Finalise on the returned item, and
' the hourglass hide callback runs on every exit.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.JobStatus
    Public Class API

#Region "Boilerplate code. Copy & paste - no need to modify!"
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every [Get] call on this instance; the pruning loop depends on the default
        ''' FIFO queue behind BlockingCollection.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "JobStatus"

        ''' <summary>
        ''' True only when exactly one cached entry has the id; no match and duplicate ids both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From c In CacheItemList Where c.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Get Cache Item"

        ''' <summary>
        ''' Because usp_GetJobStatus takes no parameters, any live cached entry can answer the call.
        ''' </summary>
        Public Function [Get]() As CacheItem

            Dim cacheRow As CacheItem = New CacheItem
            Dim errMessage As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                Dim taken As CacheItem = Nothing
                ' Takes and re-adds up to Count entries once each, dropping expired ones; it stops
                ' early if a TryTake finds the collection empty.
                For i As Integer = 1 To CacheItemList.Count
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    If taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Only the first entry in latest-expiry order is used.
                For Each item As CacheItem In (From c In CacheItemList Order By c.ExpiryDateTime Descending)
                    cacheRow = item
                    Exit For
                Next

                'If the cacheRow is empty, then we need to go call the DB & add it.
                If cacheRow.MasterData Is Nothing Then

                    cacheRow.CacheItemID = Date.Now.Ticks
                    cacheRow.ProcName = "usp_GetJobStatus"
                    cacheRow.RootName = "JobStatus"
                    cacheRow.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheRow.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobStatus)
                    cacheRow.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobStatus)
                    cacheRow.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobStatus)

                    Dim conn As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable()

                    Dim timeStarted As Long = Date.Now.Ticks
                    cacheRow.Parameters = cacheRow.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        cmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheRow.QueryTimeout,
                            .CommandText = cacheRow.ProcName
                            }

                        ' SQLParameters builds a new list on each read, so the command gets
                        ' separate objects from those stored in Parameters; a SqlParameter can
                        ' belong to only one command's collection.
                        cmd.Parameters.AddRange(cacheRow.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        'Handle MaxRows
                        Dim rowCnt As Integer = dt.Rows.Count
                        ' With MaxRows 200 and 250 rows, the flag is set and the first 200 rows
                        ' are kept; a missing MaxRows never trims.
                        Dim tmp As Boolean? = If(cacheRow.MaxRows Is Nothing, Nothing, rowCnt > cacheRow.MaxRows)
                        If tmp.GetValueOrDefault Then
                            cacheRow.IsMaxRows = True
                            dt = (From r In dt Take cacheRow.MaxRows.Value).CopyToDataTable
                        End If

                        cacheRow.MasterData = dt
                        CacheItemList.Add(cacheRow)

                        cacheRow.Finalise(errMessage, timeStarted)

                    Catch sqlEx As SqlClient.SqlException
                        cacheRow.Finalise(errMessage, timeStarted, , , sqlEx)
                    Catch ex As Exception
                        cacheRow.Finalise(errMessage, timeStarted, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed load returns here without raising HandleDALIsMaxRows.
                    If Not cacheRow.Success Then Return cacheRow

                End If

                If cacheRow.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheRow)
                End If

                Return cacheRow

            Finally
                ' Runs on every exit, including cache hits that never showed the hourglass.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

#Region "Save"

#End Region

#Region "Delete"

#End Region

    End Class
End Namespace
