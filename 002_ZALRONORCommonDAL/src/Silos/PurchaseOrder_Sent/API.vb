' Runs the stored procedure usp_ProcessPurchaseOrder_Sent for an optional purchase order ID and
' reports the outcome as a ProcResult. Execute builds the parameter and the ProcResult, opens a
' connection with the credentials given to the constructor, and subscribes Proc_InfoMessage so
' server info messages collect in _infoMessage. It then executes and finalises the result. Cleanup
' in Finally attaches the collected messages, unsubscribes, expires related caches through
' CacheExpiry and releases the connection and command.
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.PurchaseOrder_Sent

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Recreated at the start of each execution and filled by Proc_InfoMessage while the procedure
    ''' runs.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_Sent"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID; none or duplicates both give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal PurchaseOrderID As Integer? = Nothing) As ProcResult
      Dim params As New List(Of SqlClient.SqlParameter)
      Dim returnValue As String = Nothing

      ' Stamped before any work, so failed calls still count as activity.
      Common.Helpers.RENNONOR.LastActivityDateTime = Now()

      Try
        Const procName = "usp_ProcessPurchaseOrder_Sent"

        params.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

        Dim p As New ProcResult With {
                        .ProcName = procName,
                        .RootName = "PurchaseOrder_Sent",
                        .Parameters = params,
                        .ProcType = Constants.Enums.ProcType.PROCESS,
                        .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                     }

        ' Null-conditional, so nothing runs when no callback is set; the outer Finally always
        ' calls the matching hide callback.
        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cnn As New Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim startedTicks = Now().Ticks
        Try
          _infoMessage = New StringBuilder()
          cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          cmd.Connection = cnn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_Sent)

          cmd.CommandText = p.ProcName
          cmd.Parameters.AddRange(params.ToArray())

          ' Removed again in Finally, so the handler does not stay attached to the connection
          ' after this call.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          ' On success both error arguments are Nothing; the catches pass a general exception
          ' fourth or a SqlException fifth.
          p.Finalise(returnValue, startedTicks, Nothing, Nothing, Nothing)

        Catch sqlEx As SqlClient.SqlException
          p.Finalise(returnValue, startedTicks, Nothing, Nothing, sqlEx)
        Catch ex As Exception
          p.Finalise(returnValue, startedTicks, Nothing, ex, Nothing)
        Finally
          p.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs whether the procedure succeeded or failed.
          CacheExpiry.ExpireProcessRelatedCache()

          If cnn IsNot Nothing Then cnn.CloseConn()
          cnn.Dispose()
          cmd.Dispose()
        End Try

        Return p

      Finally
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
