Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.StockAllocation_Transfer
	
''' <summary>StockAllocation_Transfer - API parts that are particular to a StockAllocation_Transfer</summary>
Public Class API 

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    ''' <summary>A concurrent collection of CacheItem</summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    ''' <summary>The name of this cache (matches the class name)</summary>
    Friend Property CacheName As String = "StockAllocation_Transfer"

    ''' <summary>Returns the CacheExists status of a particular item in the CacheItemList</summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item carries the id; no match and a duplicated id both
            ' give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).count = 1
        End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="appDbCredentials"></param>
    ''' <remarks></remarks>
    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Runs usp_ProcessStockAllocation_Transfer. Every argument is optional, and all four
    ''' parameters are always sent, including those left as Nothing. Errors from opening or running
    ''' the procedure come back in the ProcResult, not as exceptions.
    ''' </summary>
    Public Function Execute(Optional ItemQty As Decimal? = Nothing, Optional JobID As Integer? = Nothing, Optional PurchaseOrderLineID As Integer? = Nothing, Optional ToJobID As Integer? = Nothing) As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim t As ProcResult
        Dim hint As String = Nothing

        ' Stamped on every call before any work, so a call that later fails still counts as
        ' activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        ' The outer Try hides the hour glass on every exit, including an exception from parameter
        ' building before the inner Try.
        Try
            ' Add Parameters to SQLCommand
            params.Add(ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
            params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            ' InputOutput: the value sent can be replaced by the procedure and is read back as
            ' this call's return value.
            params.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderLineID))
            params.Add(ParameterHelper.CreateParameter("ToJobID", SqlDbType.Int, ParameterDirection.Input, ToJobID))

            t = New ProcResult() With {.ProcName = "usp_ProcessStockAllocation_Transfer", .RootName = "StockAllocation_Transfer", .Parameters = params, .ProcType = ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

            ' Show the Hour Glass (Application specific - may be different for each Application)
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As New SqlCommand
            ' Start ticks, passed to Finalise on every path.
            Dim gt As Long = DateTime.Now.Ticks

            Try
                ' A fresh buffer for each call, hooked up before execution so PRINT and
                ' low-severity messages from the procedure are collected.
                _infoMessage = New StringBuilder
                ' Open Connection.
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockAllocation_Transfer)
                cmd.CommandText = t.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Execute command
                cmd.ExecuteNonQuery()

                '  If this SProc has an int return value
                If cmd.Parameters.Item("@PurchaseOrderLineID").Value Is DBNull.Value Then
                    ' The procedure left the output null, so no line id is returned.
                    t.ReturnValue = Nothing
                Else
                    ' The lookup uses the "@" form of the name, so the parameter built above must
                    ' carry that name. This is reached only after a successful execution; on
                    ' error, ReturnValue is not set here.
                    t.ReturnValue = DirectCast(cmd.Parameters.Item("@PurchaseOrderLineID").Value, Integer?)
                End If

                ' Finalise the ProcResult
                t.Finalise(hint, gt, Nothing, Nothing, Nothing)

            Catch sqlex As SqlException
                ' The SP returned RETURN -1 (unsuccessful update) or another SQLEXeption error has occured.
                t.Finalise(hint, gt, Nothing, Nothing, sqlex)
            Catch e As Exception
                t.Finalise(hint, gt, Nothing, e, Nothing)
            Finally
                ' Runs on success and failure alike. Gathered messages are attached, dependent
                ' caches are cleared and the connection is closed in both cases.
                t.Information = _infoMessage

                ' Detached before the close so later messages on this connection no longer reach
                ' this instance's buffer.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Expire dependent cache entries
                CacheExpiry.ExpireProcessRelatedCache()

                ' Close and dispose the connection
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                cmd.Dispose()
            End Try

            Return t

        Finally
            ' Hide the Hour Glass
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
