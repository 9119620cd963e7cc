' Runs the usp_ProcessPurchaseOrder_ReOpen stored procedure for one purchase order and returns a
' ProcResult describing the outcome. Execute builds the parameter list and opens a connection from
' the credentials given to the constructor. It attaches an InfoMessage handler that gathers server
' messages into a StringBuilder field, then runs the procedure without reading rows. Whatever
' happens, the gathered messages are attached to the result, the process-related caches are
' expired and the connection is closed, and the hourglass hide callback runs last.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Attributes
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Text

Namespace Silos.PurchaseOrder_ReOpen
Public Class API

    ''' <summary>
    ''' Set once in the constructor and read on every Execute to open the connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Replaced at the start of each Execute and filled by Proc_InfoMessage while the procedure
    ''' runs.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the id; no match and duplicate matches
            ' both give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "PurchaseOrder_ReOpen"
        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Purpose: To process PurchaseOrder ReOpen
    ''' </summary>
    ''' <param name="PurchaseOrderID">To process a specified PurchaseOrder record</param>
    Public Function Execute(ByVal Optional PurchaseOrderID As Integer? = Nothing) As ProcResult

        Dim sqlParameterList As New List(Of SqlParameter)
        Dim msgError As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            sqlParameterList.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessPurchaseOrder_ReOpen",
                .RootName = "PurchaseOrder_ReOpen",
                .Parameters = sqlParameterList,
                .ProcType = Enums.ProcType.PROCESS,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

            Dim objDBSave As New Connection

            Dim sqlComm As New SqlCommand
            Dim startTime As Long = Date.Now.Ticks

            Try
                ' Created before the connection opens and the handler is attached, so messages
                ' from this call never land in a builder left over from an earlier call.
                _infoMessage = New StringBuilder

                objDBSave.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                '--- Create Query String ---
                '--- Execute Query ---
                sqlComm.Connection = objDBSave.Conn
                sqlComm.CommandType = CommandType.StoredProcedure
                sqlComm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_ReOpen)
                sqlComm.CommandText = result.ProcName

                sqlComm.Parameters.AddRange(sqlParameterList.ToArray)

                ' Attached only after the command is set up and detached in Finally, so messages
                ' raised by the procedure during ExecuteNonQuery are captured in _infoMessage.
                AddHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                sqlComm.ExecuteNonQuery()

                ' msgError is still Nothing on this path; startTime is the tick count taken before
                ' the connection was opened.
                result.Finalise(msgError, startTime)

            Catch ex As SqlException

                ' A SqlException goes in the fifth argument and any other exception in the fourth,
                ' keeping the two kinds apart; neither is rethrown, so the caller learns of
                ' failure only through the returned result.
                result.Finalise(msgError, startTime, , , ex)

            Catch ex As Exception

                result.Finalise(msgError, startTime, , ex)

            Finally

                ' Set even on failure, so server messages printed before an error still reach the
                ' caller.
                result.Information = _infoMessage

                If sqlComm.Connection IsNot Nothing Then

                    RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                End If

                ' Inside Finally, so the caches are cleared whether the procedure succeeded or
                ' threw.
                CacheExpiry.ExpireProcessRelatedCache()

                If objDBSave IsNot Nothing Then objDBSave.CloseConn()
                objDBSave.Dispose()
                sqlComm.Dispose()

            End Try

            Return result

        Finally

            ' The outer Finally pairs with the show call above, hiding the hourglass even if an
            ' exception escapes the inner block.
            If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()

        End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

        ' Each server message becomes one line of the builder.
        _infoMessage.AppendLine(e.Message)

    End Sub

End Class
End Namespace
