' Runs the usp_ProcessPurchaseOrderLine_CalcTotals stored procedure for an optional purchase order
' and reports the outcome as a ProcResult. Execute opens a connection with the stored credentials
' and subscribes Proc_InfoMessage, so server messages collect in _infoMessage. It then runs the
' procedure without reading rows. Whatever the outcome, it copies the gathered messages onto the
' result, unsubscribes, clears the related silo caches through CacheExpiry and closes the
' connection. The DAL hourglass hooks bracket the whole call.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine_CalcTotals
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' Default property: api(id) is True only when exactly one cached item has that CacheItemID, so
    ''' both no match and duplicate matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me.CacheItemList = New BlockingCollection(Of Framework.CacheItem)
        Me.CacheName = "PurchaseOrderLine_CalcTotals"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional PurchaseOrderID As Integer? = Nothing) As ProcResult
        Dim Params As New List(Of SqlParameter)
        Dim AuthPrin As String = Nothing
        ' Stamped before any work, so the activity time moves even when the call later fails.
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            Params.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

            Dim Result As New ProcResult With {
                .ProcName = "usp_ProcessPurchaseOrderLine_CalcTotals",
                    .RootName = "PurchaseOrderLine_CalcTotals",
                    .Parameters = Params,
                    .ProcType = ProcType.PROCESS,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim DBConn As New Framework.Connection
            Dim Cmd As New SqlCommand
            Dim Start As Long = DateTime.Now.Ticks
            Try
                ' A fresh builder is made before the handler is attached, so messages from an
                ' earlier run on this instance never carry over.
                _infoMessage = New StringBuilder
                DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                Cmd.Connection = DBConn.Conn
                Cmd.CommandType = CommandType.StoredProcedure
                Cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrderLine_CalcTotals)
                Cmd.CommandText = Result.ProcName
                Cmd.Parameters.AddRange(Params.ToArray)
                ' The handler is attached before ExecuteNonQuery, so it receives messages the
                ' server raises while the procedure runs.
                AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                Cmd.ExecuteNonQuery()
                Result.Finalise(AuthPrin, Start, Nothing, Nothing, Nothing)
            Catch ex As SqlException
                Result.Finalise(AuthPrin, Start, Nothing, Nothing, ex)
            Catch ex As Exception
                Result.Finalise(AuthPrin, Start, Nothing, ex, Nothing)
            Finally
                Result.Information = _infoMessage
                If Cmd.Connection IsNot Nothing Then RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs on success and failure alike, so the dependent silo caches are emptied
                ' after every attempt.
                CacheExpiry.ExpireProcessRelatedCache()
                If DBConn IsNot Nothing Then DBConn.CloseConn()
                DBConn.Dispose()
                Cmd.Dispose()
            End Try
            Return Result
        Finally
            ' The outer Finally hides the hourglass even when building the result throws before
            ' the inner Try is reached.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Each server message is added as its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
