' Runs the stored procedure usp_System_ProcessDBSchedule_Immediate for a job definition ID and a
' free-text parameter, returning a ProcResult. Execute builds the inputs and connects with the
' constructor's credentials. Proc_InfoMessage copies server messages into _infoMessage during the
' run. Failures are folded into the result by Finalise rather than propagated. The Finally block
' always attaches the collected messages, unhooks the handler, clears the DBScheduleJob cache list
' through CacheExpiry, and closes the connection.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBSchedule_Immediate


    ''' <summary>
    ''' Holds the credentials for every Execute, plus a cache list and name for this silo. The list
    ''' starts empty and nothing in this class fills it.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts cached items whose ID equals id and answers True only for a count of
                ' exactly one. With IDs 3 and 8 cached, id 8 gives True, id 4 gives False, and a
                ' duplicated ID gives False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
            CacheName = "DBSchedule_Immediate"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Execute swaps in a fresh builder each time, so only the current run's messages end up in
        ''' the returned result.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

        Public Function Execute(Optional JobDefID As System.Nullable(Of Integer) = Nothing _
                                , Optional ParameterText As String = Nothing _
                                ) As ZALRONOR.Common.DAL.Framework.ProcResult

            Dim result As ZALRONOR.Common.DAL.Framework.ProcResult
            Dim sqlParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter) = New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            ' Never assigned, so every Finalise call receives Nothing here.
            Dim parentCacheItemIDToExpire As String = Nothing

            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now

            Try

                sqlParameters.Add(
                    ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter(
                        "JobDefID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, JobDefID))
                sqlParameters.Add(
                    ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter(
                        "ParameterText", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, ParameterText))

                result = New ZALRONOR.Common.DAL.Framework.ProcResult _
                    With {
                        .ProcName = "usp_System_ProcessDBSchedule_Immediate",
                        .RootName = "DBSchedule_Immediate",
                        .Parameters = sqlParameters,
                        .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS,
                        .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    }

                ' Callbacks run only when assigned. The hide call is in the outer Finally, so it
                ' happens even if an exception escapes.
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As ZALRONOR.Common.DAL.Framework.Connection = New ZALRONOR.Common.DAL.Framework.Connection
                Dim sqlCommand As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
                Dim startTicks As Long = System.DateTime.Now.Ticks
                _infoMessage = New System.Text.StringBuilder

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    sqlCommand.Connection = conn.Conn
                    sqlCommand.CommandType = System.Data.CommandType.StoredProcedure
                    sqlCommand.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBSchedule_Immediate)
                    sqlCommand.CommandText = result.ProcName
                    sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                    ' Hooked before ExecuteNonQuery so that any message the procedure raises while
                    ' running is appended to _infoMessage.
                    AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlCommand.ExecuteNonQuery()
                    ' The procedure returns no rows. Finalise records success here, while the
                    ' Catch blocks hand it the SqlException or the general exception in different
                    ' positions, so errors come back in the result.
                    result.Finalise(parentCacheItemIDToExpire, startTicks)

                Catch sqlEx As System.Data.SqlClient.SqlException
                    result.Finalise(parentCacheItemIDToExpire, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As System.Exception
                    result.Finalise(parentCacheItemIDToExpire, startTicks, Nothing, ex)
                Finally
                    result.Information = _infoMessage
                    ' Skipped when the connection never opened, because the handler was never
                    ' attached in that case.
                    If Not sqlCommand.Connection Is Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Placed in Finally, so the job cache is emptied whether or not the procedure
                    ' succeeded.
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
        ''' Empties only the DBScheduleJob cache list on RENNONOR.DataLayer, so no job entry cached
        ''' before this run remains there.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            With ZALRONOR.Common.Helpers.RENNONOR.DataLayer
                .DBScheduleJob.CacheItemList.Clear()
            End With

        End Sub

    End Class

End Namespace
