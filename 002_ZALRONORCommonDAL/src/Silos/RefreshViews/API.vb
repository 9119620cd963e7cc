' Runs a parameterless stored procedure and returns a ProcResult with its outcome and any info
' messages the server raises. Execute stamps the activity time, opens a connection from the stored
' credentials, and routes the connection's InfoMessage events into _infoMessage through
' Proc_InfoMessage. It then executes the command and finalises the result. A SqlException or any
' other exception is caught and passed to Finalise, never rethrown. The inner Finally detaches the
' handler, calls the cache expiry hook and disposes everything, and the outer one hides the
' hourglass.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.RefreshViews

Public Class API

#Region "Constructor & Private Members"

  ''' <param name="appDbCredentials">The IAppDALProcessor will instantiate this with the stored LogDBCredentials.</param>
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "RefreshViews"

  Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' Exactly one match gives True; none or duplicates give False.
      Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region


  Public Function Execute() As ProcResult
    Dim result As ProcResult
    Dim mParameters As New List(Of SqlClient.SqlParameter)
    Dim pErrorMessage As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      Dim mProcResult As New ProcResult
      With mProcResult
        .ProcName = "usp_Admin_ProcessRefreshViews"
        .RootName = "RefreshViews"
        .Parameters = mParameters
        .ProcType = Constants.Enums.ProcType.PROCESS
        .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
      End With
      result = mProcResult

      Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

      Dim connection As New Connection
      Dim cmd As New SqlClient.SqlCommand
      Dim msStart As Long = DateTime.Now.Ticks

      Try
        ' Reset per call; because it is a field, two concurrent Execute calls on one instance
        ' would write into the same builder.
        _infoMessage = New Text.StringBuilder
        'open the connection
        connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

        With cmd
          .Connection = connection.Conn
          .CommandType = System.Data.CommandType.StoredProcedure
          ' The timeout comes from per-procedure settings, not from a fixed value.
          .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessRefreshViews)
          .CommandText = mProcResult.ProcName
          .Parameters.AddRange(mParameters.ToArray)
        End With

        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        cmd.ExecuteNonQuery()

        mProcResult.Finalise(pErrorMessage, msStart)

      Catch ex As SqlClient.SqlException

        mProcResult.Finalise(pErrorMessage, msStart, , , ex)

      Catch ex As Exception

        mProcResult.Finalise(pErrorMessage, msStart, , ex)

      Finally
        ' Information is set even on failure, holding whatever messages arrived before the error.
        result.Information = _infoMessage
        If Not cmd.Connection Is Nothing Then
          RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If

        ' Runs on success and on failure alike.
        CacheExpiry.ExpireProcessRelatedCache()

        connection?.CloseConn()
        connection.Dispose()
        cmd.Dispose()
      End Try

      Return result

    Finally
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Each server message is added on its own line, in the order it arrives.
  ''' </summary>
  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

  Private _infoMessage As Text.StringBuilder

End Class

End Namespace
