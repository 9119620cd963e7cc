' Runs the stored procedure that processes supplier product batch prices, optionally for one
' purchase order, and returns a ProcResult carrying any error and the server's informational
' messages. Execute opens a connection with the credentials given to the constructor and attaches
' Proc_InfoMessage to that connection's InfoMessage event, so messages printed during the
' procedure collect in _infoMessage. It then runs the procedure without reading rows and finalises
' the result with success, a SqlException or another exception. The inner Finally hands the
' messages to the result, detaches the handler, clears the related caches through CacheExpiry and
' closes the connection. The outer Finally hides the hourglass, so it is hidden even when an error
' escapes.
Imports System.Collections.Concurrent
Imports System.Diagnostics.CodeAnalysis
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers.ParameterHelper
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Silos

Namespace Silos.SupplierProduct_BatchPrice
Public Class API
  ''' <summary>
  ''' Set once by the constructor and used for every connection that Execute opens.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Message buffer for a single call: Execute replaces it at the start of each call, and the inner
  ''' Finally copies it into the result.
  ''' </summary>
  Private _infoMessage As StringBuilder

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SupplierProduct_BatchPrice"
  ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one entry has this ID, so no match and duplicate IDs both give
      ' False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    Me._appDbCredentials = appDbCredentials
  End Sub
  ''' <summary>
  ''' PurchaseOrderID is optional, and the value given, Nothing included, goes unchanged to
  ''' CreateParameter as the procedure's only input.
  ''' </summary>
  Public Function Execute(Optional ByVal PurchaseOrderID? As Integer = Nothing) As ProcResult
    Dim params As New List(Of SqlParameter)()
    Dim xml As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      params.Add(CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

      Dim executionItem As New ProcResult With {
          .ProcName = "usp_ProcessSupplierProduct_BatchPrice",
          .RootName = "SupplierProduct_BatchPrice",
          .Parameters = params,
          .ProcType = ProcType.PROCESS,
          .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
              }

      ' The null-conditional call does nothing when no hourglass callback is registered.
      Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

      Dim connection As New Connection
      Dim command As New SqlCommand
      ' The start ticks are passed to every Finalise call, on success and on failure alike.
      Dim start = DateTime.Now.Ticks
      Try
        _infoMessage = New StringBuilder()
        connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password)
        command.Connection = connection.Conn
        command.CommandType = CommandType.StoredProcedure
        command.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSupplierProduct_BatchPrice)
        command.CommandText = executionItem.ProcName
        command.Parameters.AddRange(params.ToArray)
        ' The handler is attached only after the command has its connection, and before execution,
        ' so messages raised while the procedure runs reach _infoMessage.
        AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' No rows are read, so xml stays Nothing when it is passed to Finalise.
        command.ExecuteNonQuery()
        executionItem.Finalise(xml, start)
      Catch sqlEx As SqlClient.SqlException
        ' SqlException is caught before Exception because the more specific handler must come
        ' first.
        executionItem.Finalise(xml, start, sqlException:=sqlEx)
      Catch ex As Exception
        executionItem.Finalise(xml, start, exception:=ex)
      Finally
        ' This runs in Finally, so a failed call still returns whatever messages were collected.
        executionItem.Information = _infoMessage
        If command.Connection IsNot Nothing Then
          ' Detaching the handler stops the connection from holding a reference back to this
          ' instance.
          RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If
        ' The caches are cleared even when the procedure failed.
        CacheExpiry.ExpireProcessRelatedCache()
        If connection IsNot Nothing Then
          connection.CloseConn()
        End If
        connection.Dispose()
        command.Dispose()
      End Try

      Return executionItem
    Finally
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    ' Each server message goes on its own line.
    _infoMessage.AppendLine(e.Message)
  End Sub
End Class
End Namespace
