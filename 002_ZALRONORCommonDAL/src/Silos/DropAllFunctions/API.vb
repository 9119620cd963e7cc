' Runs one administrative stored procedure with no parameters and returns its outcome as a
' ProcResult, including any informational messages the server prints while it runs. Those messages
' are gathered in a per-call buffer through a connection event handler that is attached just
' before execution and detached in the Finally block. Errors are not rethrown: they are recorded
' on the result, so callers must inspect it.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Text


Namespace Silos.DropAllFunctions
Public Class API
#Region "Properties and Constructor"

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String = "DropAllFunctions"

  ''' <summary>
  ''' True only when exactly one cached item has this ID; no match and duplicate matches both give
  ''' False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region


  Public Function Execute() As ProcResult


    'Fields
    Dim params As New List(Of System.Data.SqlClient.SqlParameter)
    Dim cacheInfo As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      'Param Setup
      Dim result As New ProcResult With {.ProcName = "usp_Admin_ProcessDropAllFunctions", .RootName = "DropAllFunctions", .Parameters = params, .ProcType = Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

      'Execute
      RENNONOR.ShowDALHourGlass?.Invoke()

      Using dbConn As New ZALRONOR.Common.DAL.Framework.Connection
        Dim dbCmd As New SqlClient.SqlCommand

        Dim dbConnDuration As Long = DateTime.Now.Ticks
        ' The buffer is replaced before each call because it is an instance field;
        ' Proc_InfoMessage writes into whichever buffer is current.
        Try
          'Record Info Messages sent from DB
          _infoMessage = New StringBuilder()

          'Server Call
          dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          dbCmd.Connection = dbConn.Conn
          dbCmd.CommandType = CommandType.StoredProcedure
          dbCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessDropAllFunctions)

          dbCmd.CommandText = result.ProcName
          dbCmd.Parameters.AddRange(params.ToArray())

          ' Attached before ExecuteNonQuery so that messages raised during the call are captured.
          AddHandler dbCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          dbCmd.ExecuteNonQuery()

          result.Finalise(cacheInfo, dbConnDuration)

        Catch ex As SqlClient.SqlException
          ' SQL errors go in the last Finalise argument and other errors in the one before it,
          ' keeping the two kinds apart on the result.
          result.Finalise(cacheInfo, dbConnDuration, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(cacheInfo, dbConnDuration, Nothing, ex, Nothing)
        Finally
          ' Set in Finally so that messages printed before a failure still reach the caller.
          result.Information = _infoMessage
          ' Removing the handler stops the connection calling back into this instance once the
          ' command is done.
          If dbCmd.Connection IsNot Nothing Then RemoveHandler dbCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          CacheExpiry.ExpireProcessRelatedCache()
          dbConn.CloseConn()
          dbCmd.Dispose()
        End Try
      End Using

      Return result

    Finally
      ' Paired with the Show call above, and runs even if setup throws before the Using block is
      ' reached.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class
End Namespace
