' Runs the stock-take confirmation procedure and collects any informational messages the server
' sends while it runs. Execute attaches Proc_InfoMessage to the connection's InfoMessage event
' before the call, detaches it afterwards, and copies the gathered text into the ProcResult even
' when the procedure fails. Once the call ends, whatever the outcome, CacheExpiry clears the
' caches whose data confirmation can change. Errors are recorded in the returned ProcResult rather
' than thrown.
Imports System.Text
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockTake_Confirm
Public Class API
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Reset at the start of each Execute and filled by Proc_InfoMessage during it.
  ''' </summary>
  Private _infoMessage As StringBuilder

  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "StockTake_Confirm"

  ' Returns true when an item exists in the cache with the same CacheItemID.
  Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region "Processes"

  Public Function Execute(Optional ByVal StockTakeID As Integer? = Nothing) As Framework.ProcResult
    Dim result As Framework.ProcResult
    Dim SQLParameters As New List(Of SqlClient.SqlParameter)

    Dim Proc_SQL As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' Add parameters to array
      SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.Input, StockTakeID))

      ' PerformanceLogThreshold: defined in web.config. If exceeded in production, an entry is created in the Event Log.
      result = New Framework.ProcResult With {
        .ProcName = "usp_ProcessStockTake_Confirm",
        .RootName = "StockTake_Confirm",
        .Parameters = SQLParameters,
        .ProcType = Constants.Enums.ProcType.PROCESS,
        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
      }

      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim cn As New Framework.Connection
      ' Created before the Try so the Finally can dispose it even when opening the connection
      ' throws.
      Dim cmd As New SqlClient.SqlCommand
      Dim fromDb As Long = DateTime.Now.Ticks
      _infoMessage = New StringBuilder

      Try
        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
        cmd.Connection = cn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockTake_Confirm)
        cmd.CommandText = result.ProcName
        cmd.Parameters.AddRange(SQLParameters.ToArray)

        ' Attached before execution so that PRINT output and low-severity messages raised by the
        ' procedure are captured.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()
        result.Finalise(Proc_SQL, fromDb, Nothing, Nothing, Nothing)

      Catch ex As SqlClient.SqlException
        result.Finalise(Proc_SQL, fromDb, Nothing, Nothing, ex)
      Catch ex As Exception
        result.Finalise(Proc_SQL, fromDb, Nothing, ex, Nothing)
      Finally
        ' Set on failure as well, so any messages sent before an error still reach the caller.
        result.Information = _infoMessage
        ' Connection is still Nothing if OpenConn failed, and in that case no handler was
        ' attached.
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        CacheExpiry.ExpireProcessRelatedCache()

        ' Close connection.
        cn?.CloseConn()
        cn.Dispose()
        cmd.Dispose()
      End Try

      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function


  ''' <summary>
  ''' Appends each server message on its own line.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

#End Region

End Class
End Namespace
