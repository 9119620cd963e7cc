' Runs the stored procedure usp_System_ProcessDBSchedule_Cancel with a schedule time and schedule
' ID and returns a ProcResult holding the outcome and any server info messages. Execute builds the
' two input parameters and opens a connection with the credentials given to the constructor. It
' attaches Proc_InfoMessage so server messages collect in the instance's _infoMessage builder,
' then runs the procedure. Errors are recorded in the result through Finalise rather than thrown.
' Whatever the outcome, the Finally block attaches the messages, detaches the handler, clears the
' DBScheduleJob and EventLog_DeploymentList cache lists through CacheExpiry, and closes the
' connection.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBSchedule_Cancel


    ''' <summary>
    ''' Keeps the credentials used on every run, plus a cache list and name for this silo. The list
    ''' starts empty here, and no code in this class adds to it.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the given ID. With cached IDs 5 and
                ' 7, id 5 gives True and id 9 gives False. Two items that both have ID 5 would
                ' also give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
            CacheName = "DBSchedule_Cancel"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Execute replaces this with a new builder on each call, so messages from an earlier run
        ''' never reach a later result. Proc_InfoMessage appends to whichever builder is current.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

        Public Function Execute(Optional ScheduleDateTime As System.Nullable(Of DateTime) = Nothing _
                                , Optional ScheduleID As System.Nullable(Of Integer) = Nothing _
                                ) As ZALRONOR.Common.DAL.Framework.ProcResult

            Dim result As ZALRONOR.Common.DAL.Framework.ProcResult
            Dim sqlParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter) = New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            ' Stays Nothing throughout and is passed unchanged to every Finalise call.
            Dim parentCacheItemIDToExpire As String = Nothing

            ' Stamped before any work starts, so a call that later fails still counts as activity.
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now

            Try

                sqlParameters.Add(
                    ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter(
                        "ScheduleDateTime", System.Data.SqlDbType.DateTime, System.Data.ParameterDirection.Input, ScheduleDateTime))
                sqlParameters.Add(
                    ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter(
                        "ScheduleID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ScheduleID))

                result = New ZALRONOR.Common.DAL.Framework.ProcResult _
                    With {
                        .ProcName = "usp_System_ProcessDBSchedule_Cancel",
                        .RootName = "DBSchedule_Cancel",
                        .Parameters = sqlParameters,
                        .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS,
                        .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    }

                ' Invoked only if a callback is assigned. The matching hide is in the outer
                ' Finally, so it runs however Execute exits.
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As ZALRONOR.Common.DAL.Framework.Connection = New ZALRONOR.Common.DAL.Framework.Connection
                Dim sqlCommand As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
                Dim startTicks As Long = System.DateTime.Now.Ticks
                _infoMessage = New System.Text.StringBuilder

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    sqlCommand.Connection = conn.Conn
                    sqlCommand.CommandType = System.Data.CommandType.StoredProcedure
                    sqlCommand.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBSchedule_Cancel)
                    sqlCommand.CommandText = result.ProcName
                    sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                    ' The handler is attached after the connection exists and before execution, so
                    ' messages the procedure raises are captured.
                    AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' On success, Finalise gets only the start ticks. The two Catch blocks pass a
                    ' SqlException or a general exception in different argument slots, so callers
                    ' find failures inside the result instead of receiving an exception.
                    sqlCommand.ExecuteNonQuery()
                    result.Finalise(parentCacheItemIDToExpire, startTicks)

                Catch sqlEx As System.Data.SqlClient.SqlException
                    result.Finalise(parentCacheItemIDToExpire, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As System.Exception
                    result.Finalise(parentCacheItemIDToExpire, startTicks, Nothing, ex)
                Finally
                    result.Information = _infoMessage
                    ' If OpenConn failed, Connection was never assigned and no handler was added,
                    ' so there is nothing to remove.
                    If Not sqlCommand.Connection Is Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Because this is in Finally, the dependent caches are cleared even when the
                    ' procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sqlCommand.Dispose()

                End Try

                Return result

            Finally

                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)

            _infoMessage.AppendLine(e.Message)

        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the cached item lists of DBScheduleJob and EventLog_DeploymentList on the shared
        ''' RENNONOR.DataLayer, so no entry cached before this run is left in either list.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            With ZALRONOR.Common.Helpers.RENNONOR.DataLayer
                .DBScheduleJob.CacheItemList.Clear()
                .EventLog_DeploymentList.CacheItemList.Clear()
            End With

        End Sub

    End Class

End Namespace
