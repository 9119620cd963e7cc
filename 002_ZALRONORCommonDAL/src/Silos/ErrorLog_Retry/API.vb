' Runs a data-changing error-log retry procedure with no parameters and reports the outcome as a
' ProcResult. Execute opens a connection from the stored credentials and gathers server messages
' into a fresh builder through Proc_InfoMessage. It records SqlException and other exceptions in
' the result rather than letting them leave the inner block. On every path it then calls the
' cache-expiry routine, disposes the connection and command, and hides the busy indicator it
' showed at the start.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.ErrorLog_Retry
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As System.Text.StringBuilder

#Region "Cache"

    Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)

    ''' <summary>
    ''' This default property lets an instance be indexed by ID. It is True only when exactly one
    ''' cached item has that ID, so both zero and duplicate entries give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Friend Property CacheName As String = "ErrorLog_Retry"

#End Region ' Cache

#Region "Ctors"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region ' Ctors

    ''' <summary>
    ''' Does not have the caching mechanism implemented.
    ''' This is a dataChanging procedure
    ''' </summary>
    ''' <returns></returns>
    Public Function [Execute]() As ProcResult

        Dim procParams As New List(Of SqlParameter)

        ' Stays Nothing because this call is not cached, and is passed unchanged to each Finalise
        ' call.
        Dim CacheID As String = Nothing

        ' this proc is supposed to be long-running. don't want calling code to time it out.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' declare proc-result. will be populated from database
            Dim procResult As New ProcResult With {
                .ProcName = "usp_System_ProcessErrorLog_Retry",
                        .RootName = "ErrorLog_Retry",
                        .Parameters = procParams,
                        .ProcType = Enums.ProcType.PROCESS,
                        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' get result from database
            Dim conn As New Connection
            Dim comm As New SqlCommand

            Dim startDateTime As Date = Date.Now
            Dim startTicks As Int64 = startDateTime.Ticks


            Try
                ' The builder is created before the connection opens, so a failed open still
                ' leaves an empty builder for Information instead of one from an earlier run.
                _infoMessage = New System.Text.StringBuilder
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                    _appDbCredentials.UserName, _appDbCredentials.Password)
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessErrorLog_Retry)
                comm.CommandText = procResult.ProcName
                comm.Parameters.AddRange(procParams.ToArray)

                ' register the handler
                ' Attached before execution so every message the procedure raises is collected
                ' into _infoMessage.
                AddHandler comm.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                comm.ExecuteNonQuery()


                ' success
                procResult.Finalise(CacheID, startTicks, Nothing, Nothing, Nothing)
            Catch ex As SqlException


                ' A SqlException goes in Finalise's last argument and any other exception in the
                ' argument before it.
                procResult.Finalise(CacheID, startTicks, Nothing, Nothing, ex)
            Catch ex As Exception

                procResult.Finalise(CacheID, startTicks, Nothing, ex, Nothing)
            Finally

                ' This block runs after success or failure. If the open failed, comm.Connection
                ' was never set, which is why removing the handler is guarded.
                procResult.Information = _infoMessage

                ' unregister the handler
                If comm.Connection IsNot Nothing Then
                    RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' cache expiry
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                comm.Dispose()
            End Try

            ' return
            Return procResult
        Finally

            ' Pairs with ShowDALHourGlass above, so the indicator is hidden even when the inner
            ' cleanup throws.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function ' Execute

#Region "Information messages from proc"

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        ' Appends each message on its own line. It relies on Execute having created _infoMessage
        ' before the handler was attached.
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class ' API
End Namespace
