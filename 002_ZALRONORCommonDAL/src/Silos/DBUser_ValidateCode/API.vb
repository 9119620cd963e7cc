' Runs the usp_Permissions_ProcessDBUser_ValidateCode stored procedure and returns a ProcResult
' describing the outcome. Execute builds typed parameters, opens its own connection from the
' stored credentials, and runs the procedure. It reads the DBUserID output back as the return
' value and collects any server info messages through Proc_InfoMessage into the shared infoMessage
' buffer. Errors are caught and recorded in the result instead of being thrown. Cache expiry and
' closing the connection always follow, and the hourglass callbacks wrap the whole call.
' CacheItemList and CacheExists form a per-instance cache keyed by CacheItemID that Execute itself
' never reads.
Imports System.Text
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBUser_ValidateCode

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Written by Proc_InfoMessage during Execute and replaced with a new buffer on each call, so
  ''' messages from one run never carry into the next.
  ''' </summary>
  Private infoMessage As StringBuilder
  Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String

  ''' <summary>
  ''' True only when exactly one cached item has this id; no match or duplicate ids both give False.
  ''' </summary>
  Public ReadOnly Property CacheExists(id as Long) As Boolean
    Get
      Return cacheItemList.Where(Function(x) x.CacheItemID = id).Count() = 1
    End Get
  End Property

  Sub New(appDbCredentials As AppDBCredentials)
    CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
    CacheName = "DBUser_ValidateCode"
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute(Optional ByVal DBUserID As Int32? = Nothing, Optional IsPasswordReset as Boolean = False, Optional IsVerify as Boolean = False, Optional ValidationCode as String = Nothing, Optional WebUID as Int32? = Nothing) As Framework.ProcResult

    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim resultText As String = Nothing

    Dim result As ProcResult

    ' Activity time is stamped before any work, so even a call that fails counts as activity.
    RENNONOR.LastActivityDateTime = Date.Now

    Try

      ' InputOutput lets the procedure send a user id back in the same parameter; a Nothing input
      ' is still sent.
      parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
      parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsPasswordReset", SqlDbType.Bit, ParameterDirection.Input, IsPasswordReset))
      parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsVerify", SqlDbType.Bit, ParameterDirection.Input, IsVerify))
      parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ValidationCode", SqlDbType.VarChar, ParameterDirection.Input, ValidationCode))
      parameters.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      result = New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_ValidateCode", .RootName = "DBUser_ValidateCode", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Connection
      Dim comm As New SqlClient.SqlCommand
      Dim startTicks As Long = DateTime.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New System.Exception(conn.ConnectionError)
        End If
        comm.Connection = conn.Conn
        comm.CommandType = CommandType.StoredProcedure
        comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(21111)
        comm.CommandText = result.ProcName
        comm.Parameters.AddRange(parameters.ToArray())
        infoMessage = New StringBuilder
        AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
        comm.ExecuteNonQuery()
        ' A database NULL becomes Nothing rather than failing the cast, so callers see an empty
        ' Int32? when no user id comes back.
        If comm.Parameters("@DBUserID").Value Is DBNull.Value Then result.ReturnValue = Nothing Else result.ReturnValue = DirectCast(comm.Parameters("@DBUserID").Value, Int32?)
        result.Finalise(resultText, startTicks, Nothing, Nothing, Nothing)
      Catch Exc As SqlClient.SqlException
        result.Finalise(resultText, startTicks, Nothing, Nothing, Exc)
      Catch Exc As System.Exception
        result.Finalise(resultText, startTicks, Nothing, Exc, Nothing)
      Finally
        ' Runs on success and failure, so any server messages gathered before an error still reach
        ' the caller.
        result.Information = infoMessage
        If Not comm.Connection Is Nothing Then
          RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If
        ' Resolves to this namespace's CacheExpiry and runs after every attempt, whether or not
        ' the procedure succeeded.
        CacheExpiry.ExpireProcessRelatedCache()
        If Not conn Is Nothing Then
          conn.CloseConn()
        End If
        conn.Dispose()
      End Try

      Return result

    Finally
      ' Sits in the outer Finally so the hourglass is hidden even when an exception escapes, such
      ' as one raised while building parameters.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
    infoMessage.AppendLine(e.Message)
  End Sub

End Class

End Namespace
