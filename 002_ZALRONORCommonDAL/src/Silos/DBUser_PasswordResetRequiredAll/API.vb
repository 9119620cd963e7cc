' Runs the usp_Permissions_ProcessDBUser_PasswordResetRequiredAll stored procedure and returns a
' ProcResult describing the outcome. Execute builds the IsWindowsUser parameter and opens a
' connection from the credentials passed to the constructor. It then runs the procedure without
' reading rows, while Proc_InfoMessage gathers server info messages into a per-call buffer. On
' each path through the inner block, related caches are expired and the connection and command are
' disposed.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_PasswordResetRequiredAll
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Dim _infoMessage As Text.StringBuilder
        ''' <summary>
        ''' CacheExists is True only when exactly one item has the given id. Two items with id 5
        ''' give a count of 2, so the result is False.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DBUser_PasswordResetRequiredAll"
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function Execute(Optional IsWindowsUser As Boolean = False) As DAL.Framework.ProcResult
            Dim params As New List(Of SqlParameter)
            Dim info As String = Nothing
            ' Activity time is stamped before any work, so even a failing call counts as activity.
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                params.Add(ParameterHelper.CreateParameter("IsWindowsUser", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsWindowsUser))
                ' The result is built before the connection opens, so every catch branch can
                ' finalise it.
                Dim result As New Framework.ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_PasswordResetRequiredAll", .RootName = "DBUser_PasswordResetRequiredAll", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}
                ' The null-conditional call skips the hourglass when no callback is assigned.
                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As New SqlCommand
                ' Timing starts before the connection opens, so the logged duration includes
                ' connecting.
                Dim tickStarted As Int64 = Date.Now.Ticks
                Try
                    ' The buffer is recreated on each call, so messages never carry over between
                    ' calls.
                    _infoMessage = New System.Text.StringBuilder
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = Data.CommandType.StoredProcedure
                    cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_PasswordResetRequiredAll)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(params.ToArray)
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    result.Finalise(info, tickStarted)
                Catch ex As SqlException
                    ' A SqlException goes in a different argument slot than other exceptions, so
                    ' Finalise can tell the two apart.
                    result.Finalise(info, tickStarted,, , ex)
                Catch ex As Exception
                    result.Finalise(info, tickStarted,, ex)
                Finally
                    ' Messages are attached even on failure, since server text often explains the
                    ' error.
                    result.Information = _infoMessage
                    ' The connection is unset if OpenConn threw before assignment, and this check
                    ' avoids detaching from nothing.
                    If Not cmd.Connection Is Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Caches expire even when the procedure failed, because it may have partly
                    ' run.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    cmd.Dispose()
                End Try
                Return result
            Finally
                ' The hourglass is hidden in the outer Finally, so it also closes when building
                ' the parameter or result throws.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Appends each server message as its own line. SQL Server raises this event for
        ''' low-severity PRINT or RAISERROR output.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
