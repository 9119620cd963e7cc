' Runs one stored procedure with five optional values describing an event log entry, and returns a
' ProcResult that records success or the caught exception. Execute turns the arguments into
' SqlParameters and opens a connection from the credentials given to the constructor. While the
' procedure runs, InfoMessage events are routed to Proc_InfoMessage, which writes into a
' StringBuilder that the result later exposes as Information. Whatever the outcome, the Finally
' block detaches the handler, clears the cached lists of two other silos and closes the
' connection. The busy-indicator callbacks bracket the whole call.
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Data
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Runtime.CompilerServices

Namespace Silos.EventLog_Complete

Public Class API

#Region "Fields"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A new builder is created per Execute and its reference is stored on that call's result.
    ''' </summary>
    Private _infoMessage As StringBuilder

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Properties"

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "EventLog_Complete"

    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' Exactly one matching CacheItemID is required; duplicates make this False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

    Public Function Execute(
                Optional EventLogID As Int32? = Nothing,
                Optional EventStatusID As Int32? = Nothing,
                Optional IsCriticalError As Boolean = Nothing,
                Optional Notes As String = Nothing,
                Optional HasNotificationEmailFailure As Boolean = Nothing) As ProcResult
        Dim params As New List(Of SqlParameter)

        Dim procName As String
        procName = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Nullable integers, so an omitted EventLogID or EventStatusID reaches CreateParameter
            ' as Nothing.
            params.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID))
            params.Add(ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID))
            ' Plain Boolean cannot hold Nothing: an omitted IsCriticalError or
            ' HasNotificationEmailFailure arrives as False, the same as passing False explicitly.
            params.Add(ParameterHelper.CreateParameter("IsCriticalError", SqlDbType.Bit, ParameterDirection.Input, IsCriticalError))
            ' Sent as VarChar with no size set here; an omitted Notes is Nothing.
            params.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            params.Add(ParameterHelper.CreateParameter("HasNotificationEmailFailure", SqlDbType.Bit, ParameterDirection.Input, HasNotificationEmailFailure))

            Dim processResult As ProcResult = New ProcResult() With {
                .ProcName = "usp_System_ProcessEventLog_Complete",
                .RootName = "EventLog_Complete",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.PROCESS,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As Framework.Connection = New Framework.Connection
            Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand()

            ' Tick count before the connection opens, so the time Finalise receives includes
            ' opening it.
            Dim noTicks As Int64 = DateTime.Now.Ticks

            Try
                _infoMessage = New System.Text.StringBuilder

                conn.OpenConn(_appDbCredentials.Server,
                          _appDbCredentials.Database,
                              _appDbCredentials.UserName,
                              _appDbCredentials.Password)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessEventLog_Complete)
                cmd.CommandText = processResult.ProcName
                cmd.Parameters.AddRange(params.ToArray())

                ' Hooked before execution so every message raised during the procedure is
                ' captured.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                processResult.Finalise(procName, noTicks, Nothing, Nothing, Nothing)


            Catch sqlException As SqlException
                ' Failures are recorded on the result instead of being rethrown to the caller.
                processResult.Finalise(procName, noTicks, Nothing, Nothing, sqlException)

            Catch generalException As Exception
                processResult.Finalise(procName, noTicks, Nothing, generalException, Nothing)

            Finally
                ' Assigned in Finally, so partial messages survive a failed run.
                processResult.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Called whatever the outcome, so DBScheduleJob and EventLog_DeploymentList are
                ' re-read from the database next time.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                cmd.Dispose()

            End Try

            Return processResult

        Finally
            ' Hides the indicator on every exit path, including one where it was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Adds one line per server message to the current call's builder.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub

End Class

End Namespace
