' Runs a password-reset-required stored procedure for an optional user ID and returns its outcome
' as a ProcResult. Execute opens a connection from the constructor's credentials and routes server
' info messages through Proc_InfoMessage into a per-call StringBuilder that is attached to the
' result. On success or failure alike, the handler is detached, process-related caches are
' expired, and the connection and command are released. The indexer checks the cache list for an
' ID.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.DBUser_PasswordResetRequired
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Rebuilt at the start of each Execute and filled by Proc_InfoMessage while the procedure
    ''' runs.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_PasswordResetRequired"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional DBUserID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim jsonDTO As String = Nothing

        ' Stamped before any work, so calls that fail still count as activity.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            parameters.Add(Helpers.ParameterHelper.CreateParameter(
                       "DBUserID",
                       SqlDbType.Int,
                       ParameterDirection.Input,
                       DBUserID
                       ))

            Dim procResult As New ProcResult() With {
                .ProcName = "usp_Permissions_ProcessDBUser_PasswordResetRequired",
                .RootName = "DBUser_PasswordResetRequired",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim dbConnection As New Connection
            Dim cmd As New SqlCommand()

            ' Passed to Finalise on every path, whether the procedure succeeds or throws.
            Dim startTicks = DateTime.Now.Ticks

            Try
                _infoMessage = New Text.StringBuilder()

                dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd.Connection = dbConnection.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_PasswordResetRequired)
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(parameters.ToArray())
                ' Attached before execution so that messages raised while the procedure runs are
                ' captured.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()

                procResult.Finalise(jsonDTO, startTicks)

            Catch exSql As SqlException
                ' SqlException is caught first because it derives from Exception, and it fills a
                ' different Finalise argument than general exceptions do.
                procResult.Finalise(jsonDTO, startTicks, , , exSql)
            Catch ex As Exception
                procResult.Finalise(jsonDTO, startTicks, , ex)
            Finally
                ' Set in Finally so that messages gathered before a failure still reach the
                ' caller.
                procResult.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs even when the procedure failed.
                CacheExpiry.ExpireProcessRelatedCache()
                dbConnection?.CloseConn()
                dbConnection.Dispose()
                cmd.Dispose()
            End Try

            Return procResult

        Finally
            ' The outer Finally hides the hourglass even if setup before the inner Try throws.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only for exactly one match: ID 5 held twice gives Count 2, so the result is
            ' False, and an absent ID gives 0, also False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

End Class
End Namespace
