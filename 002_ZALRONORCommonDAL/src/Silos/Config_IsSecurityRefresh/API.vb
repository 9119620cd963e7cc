' Runs a parameterless stored procedure that returns no rows and hands back a ProcResult holding
' its timing, any SQL or general exception, and every server info message raised during the call.
' Execute opens its own connection and attaches Proc_InfoMessage so those messages collect in
' _infoMessage. On every outcome it then clears a wide set of related caches through CacheExpiry
' before closing the connection.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers

Namespace Silos.Config_IsSecurityRefresh

  Public Class API

    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "Config_IsSecurityRefresh"

    ''' <summary>
    ''' True only when exactly one cached item has this id; zero matches and duplicate ids both give
    ''' False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function Execute() As Framework.ProcResult

      Dim res As New Framework.ProcResult
      Dim SQLParameters As New List(Of SqlClient.SqlParameter)
      Dim spName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      ' The outer Finally hides the hourglass on every exit, including exceptions thrown before
      ' the inner Try starts.
      Try

        res.ProcName = "usp_ProcessConfig_IsSecurityRefresh"
        res.RootName = "Config_IsSecurityRefresh"
        res.Parameters = SQLParameters
        res.ProcType = DAL.Constants.Enums.ProcType.PROCESS

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim localCon As New DAL.Framework.Connection
        Dim localCmd As New SqlClient.SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          ' Recreated on each call so Information holds only this run's messages, and it must
          ' exist before the handler is attached.
          _infoMessage = New System.Text.StringBuilder

          If Not localCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(localCon.ConnectionError)

          With localCmd
            .Connection = localCon.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(21116)
            .CommandText = res.ProcName
            .Parameters.AddRange(SQLParameters.ToArray)
          End With

          AddHandler localCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          localCmd.ExecuteNonQuery()

          res.Finalise(spName, startTicks, Nothing, Nothing, Nothing)

        Catch ex As SqlClient.SqlException
          res.Finalise(spName, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          res.Finalise(spName, startTicks, Nothing, ex, Nothing)
        Finally
          res.Information = _infoMessage
          ' Detached so the connection's event no longer refers to this instance once the call
          ' ends.
          If Not localCmd.Connection Is Nothing Then RemoveHandler localCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Runs whether the procedure succeeded or failed, so dependent caches are cleared even
          ' after an error.
          CacheExpiry.ExpireProcessRelatedCache()

          If Not localCon Is Nothing Then localCon.CloseConn()
          localCon.Dispose()
          localCmd.Dispose()

        End Try

        Return res

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
