' Runs the usp_ProcessPurchaseOrder_Pending stored procedure for an optional purchase order. It
' returns a ProcResult holding timing, any error and the server's info messages. While the command
' runs, a handler on the connection's InfoMessage event appends each server message to a
' StringBuilder field. That field is reset at the start of every call and copied into the result
' afterwards. Whatever the outcome, the handler is detached and
' CacheExpiry.ExpireProcessRelatedCache is called before the connection closes.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrder_Pending

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared between Execute and Proc_InfoMessage; one builder per instance, replaced on each
    ''' call.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_Pending"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Nothing is passed to CreateParameter as a null PurchaseOrderID.
    ''' </summary>
    Public Function Execute(Optional ByVal PurchaseOrderID? As Integer = Nothing) As ProcResult
      Dim procParams As New List(Of SqlParameter)
      Dim infoMessage As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        procParams.Add(CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
        Dim procResult As New ProcResult With {
            .ProcName = "usp_ProcessPurchaseOrder_Pending",
            .RootName = "PurchaseOrder_Pending",
            .Parameters = procParams,
            .ProcType = Constants.Enums.ProcType.PROCESS,
            .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          }

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim StartTime As Long = DateTime.Now.Ticks

        Try
          ' Reset before the handler is attached so that messages from an earlier call do not
          ' carry over.
          _infoMessage = New StringBuilder
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_Pending)
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(procParams.ToArray)

          ' Attached after the connection opens, so only messages raised from here on are
          ' collected.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          procResult.Finalise(infoMessage, StartTime)
        Catch ex As SqlException
          procResult.Finalise(infoMessage, StartTime, , , ex)
        Catch ex As Exception
          procResult.Finalise(infoMessage, StartTime, , ex)
        Finally
          procResult.Information = _infoMessage

          ' If OpenConn throws, cmd.Connection is still Nothing, and RemoveHandler on it would
          ' fail inside Finally.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          ' Called even when the procedure failed, since it sits in Finally.
          CacheExpiry.ExpireProcessRelatedCache()

          conn?.CloseConn()
          conn.Dispose()
          cmd.Dispose()
        End Try

        Return procResult

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Each server message goes on its own line of the collected text.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace
