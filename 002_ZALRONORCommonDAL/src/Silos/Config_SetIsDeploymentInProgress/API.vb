' Runs the stored procedure usp_System_ProcessConfig_SetIsDeploymentInProgress with no parameters
' and returns its outcome as a ProcResult. Execute opens a Connection from the constructor's
' credentials and gathers server messages through Proc_InfoMessage. It runs the procedure and lets
' ProcResult.Finalise record the start time and any exception. The inner Finally always attaches
' the messages, unhooks the handler, expires process-related caches, closes the connection and
' disposes connection and command, and the hourglass is hidden on every exit path.
Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient

Namespace Silos.Config_SetIsDeploymentInProgress

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config_SetIsDeploymentInProgress"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this id; none or several give False.
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult
      Dim prm As New List(Of SqlParameter)  ' ALWAYS NEW LIST OF PARAMETERS (has to be unique)
      Dim outVal As String = Nothing

      'Performance
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        Dim result As New ProcResult With {.ProcName = "usp_System_ProcessConfig_SetIsDeploymentInProgress", .RootName = "Config_SetIsDeploymentInProgress", .Parameters = prm, .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        'Performance
        RENNONOR.ShowDALHourGlass?.Invoke()

        'Execute
        Dim conn As New Connection
        Dim cmd As New SqlCommand

        ' Captured before OpenConn, so connection time counts toward the run; ticks are
        ' 100-nanosecond units.
        Dim dtStart As Long = DateTime.Now.Ticks
        Try
          ' Get InfoMessage
          _infoMessage = New StringBuilder()
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_SetIsDeploymentInProgress)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(prm.ToArray)

          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          'Complete
          result.Finalise(outVal, dtStart, Nothing, Nothing, Nothing)

        Catch ex As SqlException
          ' Caught ahead of Exception, which it derives from; Finalise takes SQL errors last and
          ' other errors in the argument before.
          result.Finalise(outVal, dtStart, Nothing, Nothing, ex)

        Catch ex As Exception
          result.Finalise(outVal, dtStart, Nothing, ex, Nothing)

        Finally
          ' Add infomessage
          result.Information = _infoMessage

          ' Skips unhooking when OpenConn threw before a connection was assigned to the command.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          cmd.Dispose()
        End Try
        ' The result is returned on failure too; exceptions are carried in it, not rethrown.
        Return result
      Finally
        'Performance
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class


  ' CacheExpiry, which Execute calls after every run, is declared once, in CacheExpiry.vb.

End Namespace
