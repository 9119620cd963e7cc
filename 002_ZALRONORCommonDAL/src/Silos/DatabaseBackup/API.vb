' Runs usp_Admin_ProcessDatabaseBackup with an optional backup file name. It returns a ProcResult
' whose Information holds the informational messages the server sent during the run. Execute
' attaches Proc_InfoMessage to the connection's InfoMessage event before executing, and the
' handler appends each message to the _infoMessage buffer. In Finally, Execute copies the buffer
' to the result, detaches the handler and calls CacheExpiry.ExpireProcessRelatedCache. The buffer
' is instance state that each call replaces, so one API instance collects messages for one Execute
' at a time.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports AppDBCredentials = ZALRONOR.Common.DAL.Framework.AppDBCredentials
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Linq
Imports System.Text

Namespace Silos.DatabaseBackup
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "DatabaseBackup"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional DatabaseBackupFileName As String = Nothing) As ProcResult
            Dim daoParams As New List(Of SqlParameter)
            Dim result As ProcResult
            Dim authTicket As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' A Nothing file name is passed to CreateParameter unchanged.
                daoParams.Add(ParameterHelper.CreateParameter("DatabaseBackupFileName", SqlDbType.VarChar, ParameterDirection.Input, DatabaseBackupFileName))
                result = New ProcResult With {.ProcName = "usp_Admin_ProcessDatabaseBackup", .RootName = "DatabaseBackup", .Parameters = daoParams, .ProcType = Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim daoConn As New Connection
                ' Created before the Try, so Finally can check its Connection and dispose it even
                ' if opening the connection fails.
                Dim daoCmd As New SqlCommand
                Dim t1 As Long = DateTime.Now.Ticks

                Try
                    ' A fresh builder per call, so messages from an earlier run do not leak into
                    ' this result.
                    _infoMessage = New StringBuilder
                    daoConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    daoCmd.Connection = daoConn.Conn
                    daoCmd.CommandType = CommandType.StoredProcedure
                    daoCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessDatabaseBackup)
                    daoCmd.CommandText = result.ProcName
                    daoCmd.Parameters.AddRange(daoParams.ToArray)

                    ' Attached before ExecuteNonQuery, so informational messages the server sends
                    ' during execution reach the handler.
                    AddHandler daoCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    daoCmd.ExecuteNonQuery()

                    result.Finalise(authTicket, t1, Nothing, Nothing, Nothing)
                Catch ex As SqlException
                    result.Finalise(authTicket, t1, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(authTicket, t1, Nothing, ex, Nothing)
                Finally
                    ' Set even when execution failed, so messages received before the error are
                    ' still returned.
                    result.Information = _infoMessage
                    If daoCmd.Connection IsNot Nothing Then RemoveHandler daoCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    daoConn?.CloseConn()
                    daoConn.Dispose()
                    daoCmd.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Appends each message on its own line in arrival order.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
