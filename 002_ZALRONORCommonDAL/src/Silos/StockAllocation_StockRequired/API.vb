Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.StockAllocation_StockRequired
	
''' <summary>StockAllocation_StockRequired - API parts that are particular to a StockAllocation_StockRequired</summary>
Public Class API 

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    ''' <summary>A concurrent collection of CacheItem</summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    ''' <summary>The name of this cache (matches the class name)</summary>
    Friend Property CacheName As String = "StockAllocation_StockRequired"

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
    ''' Runs usp_ProcessStockAllocation_StockRequired, which takes no parameters. SQL and other
    ''' exceptions raised while opening or running it are caught and reported in the returned
    ''' ProcResult rather than thrown.
    ''' </summary>
    Public Function Execute() As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim t As ProcResult
        Dim hint As String = Nothing

        ' Stamped on every call before any work, so a call that later fails still counts as
        ' activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        ' The outer Try hides the hour glass on every exit, including an exception raised before
        ' the inner Try.
        Try

            t = New ProcResult() With {.ProcName = "usp_ProcessStockAllocation_StockRequired", .RootName = "StockAllocation_StockRequired", .Parameters = params, .ProcType = ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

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
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockAllocation_StockRequired)
                cmd.CommandText = t.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Execute command
                cmd.ExecuteNonQuery()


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
