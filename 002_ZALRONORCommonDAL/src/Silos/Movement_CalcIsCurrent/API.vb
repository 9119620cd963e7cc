' Runs the usp_ProcessMovement_CalcIsCurrent stored procedure, optionally for one stocktake, and
' reports the outcome through a ProcResult. Execute builds the parameter and the ProcResult and
' opens a connection with the stored credentials. While the procedure runs, Proc_InfoMessage
' collects server messages into the shared _infoMessage builder. Errors from the call are caught
' and passed to ProcResult.Finalise. Cache expiry and connection cleanup follow whether or not the
' call succeeded, and the busy-indicator callbacks bracket the whole run.
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Movement_CalcIsCurrent
  Public Class API
    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As System.Text.StringBuilder

    Public ReadOnly Property CacheExists(id As Int64) As Boolean
      Get
        ' True only when exactly one cached item has the ID; none or duplicates give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Movement_CalcIsCurrent"

    Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional StocktakeID As Integer? = Nothing) As ProcResult

      Dim procParameters As New List(Of System.Data.SqlClient.SqlParameter)
      ' Never assigned here, so Finalise always receives Nothing for the cache item IDs.
      Dim procCacheItemIds As String = Nothing
      Dim result As ProcResult

      RENNONOR.LastActivityDateTime = Date.Now  ' To keep alive the AppPoolRecycle
      Try
        ' ---------- ---------- ---------- ---------- ---------- ---------- ----------
        '  Set up Parameters
        procParameters.Add(CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))

        ' ---------- ---------- ---------- ---------- ---------- ---------- ----------
        '  Call Proc
        result = New ProcResult() With {
          .ProcName = "usp_ProcessMovement_CalcIsCurrent",
          .RootName = "Movement_CalcIsCurrent",
          .Parameters = procParameters,
          .ProcType = ProcType.PROCESS,
          .PerformanceLogThreshold = zalronor.common.helpers.rennonor.datalayer.PerformanceLogThreshold}

        zalronor.common.helpers.rennonor.ShowDALHourGlass?.Invoke()

        Using SQLConnection As New Framework.Connection
          Dim sqlCommand As New System.Data.SqlClient.SqlCommand
          ' Taken before the connection opens, so the timing passed to Finalise includes connect
          ' time.
          Dim startTicks As Int64 = System.DateTime.Now.Ticks

          Try
            ' Replaced on every run, so Information carries only this run's messages.
            _infoMessage = New System.Text.StringBuilder

            ' ---------- ---------- ---------- ---------- ---------- ---------- ----------
            '  get connection and setup sqlCommand
            SQLConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            sqlCommand.Connection = SQLConnection.Conn
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_CalcIsCurrent)
            sqlCommand.CommandText = result.ProcName
            sqlCommand.Parameters.AddRange(procParameters.ToArray())
            ' ---------- ---------- ---------- ---------- ---------- ---------- ----------
            ' Call the Proc
            ' Attached before the call, so messages the server raises during the run are
            ' collected.
            AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
            sqlCommand.ExecuteNonQuery()

            result.Finalise(procCacheItemIds, startTicks)

          Catch sqlEx As SqlClient.SqlException
            ' SQL errors and other errors go to different positional arguments of Finalise; either
            ' way Execute goes on to return the result rather than rethrowing.
            result.Finalise(procCacheItemIds, startTicks, , , sqlEx)
          Catch ex As Exception
            result.Finalise(procCacheItemIds, startTicks, , ex)
          Finally
            ' Set in Finally so messages gathered before a failure still reach the caller.
            result.Information = _infoMessage
            ' Guards the case where OpenConn failed and no connection was attached to the command.
            If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
            ' Runs on success and failure alike.
            CacheExpiry.ExpireProcessRelatedCache()
            SQLConnection.CloseConn()
            sqlCommand.Dispose()
          End Try
        End Using
      Finally
        ' In the outer Finally, so the indicator is hidden even when setup before the connection
        ' fails; either callback is skipped when it is not set.
        ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

      Return result
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class
End Namespace
