' Runs the parameterless stored procedure usp_System_ProcessEventLog_Overnight and returns a
' ProcResult carrying the outcome and every informational message the server sent while it ran.
' Execute opens a connection and subscribes Proc_InfoMessage to its InfoMessage event so messages
' collect in _infoMessage. Whatever the outcome, it then detaches the handler, clears two related
' caches and closes the connection. The hourglass callbacks bracket the whole call, and the hide
' runs in the outer Finally.
Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.EventLog_Overnight
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EventLog_Overnight"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or a duplicate both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult

      Dim params As New List(Of SqlClient.SqlParameter)
      Dim exception As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        Dim PR As New ProcResult With
          {
            .ProcName = "usp_System_ProcessEventLog_Overnight",
            .RootName = "EventLog_Overnight",
            .Parameters = params,
            .ProcType = ProcType.PROCESS,
            .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          }

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim cmd As New SqlClient.SqlCommand

        ' Start time in ticks, passed to Finalise on the success path and on both failure paths.
        Dim Timer As Long = DateTime.Now.Ticks

        Try
          ' Reset on each call because the buffer is an instance field and would otherwise keep
          ' messages from an earlier Execute.
          _infoMessage = New StringBuilder()
          cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          cmd.Connection = cn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessEventLog_Overnight)
          cmd.CommandText = PR.ProcName

          cmd.Parameters.AddRange(params.ToArray)

          AddHandler cmd.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

          cmd.ExecuteNonQuery()
          PR.Finalise(exception, Timer)

        Catch sqlExp As SqlClient.SqlException
          PR.Finalise(exception, Timer, , , sqlExp)

        Catch exp As Exception
          PR.Finalise(exception, Timer, , exp)

        Finally
          PR.Information = _infoMessage
          ' The connection is assigned only after OpenConn returns, so if opening failed there is
          ' no handler to detach.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs on success and failure alike, so the schedule-job and deployment caches are
          ' dropped even when the procedure threw.
          CacheExpiry.ExpireProcessRelatedCache()

          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()
          cmd.Dispose()
        End Try

        Return PR

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private _infoMessage As StringBuilder
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace
