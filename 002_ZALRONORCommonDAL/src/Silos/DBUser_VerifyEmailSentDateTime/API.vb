' Runs the stored procedure that updates a database user's verification-email sent time, with an
' Undo switch, and reports the outcome in a ProcResult rather than throwing. Execute builds two
' input-only parameters and opens a new connection from the stored credentials. It gathers server
' info messages through Proc_InfoMessage into a buffer that is reset on each call, and Finalise
' times the run. Whatever happens, the related caches are expired, the info-message handler is
' detached, and the connection and command are disposed before the result is returned.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_VerifyEmailSentDateTime
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "DBUser_VerifyEmailSentDateTime"

            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Undo defaults to Nothing, which for a Boolean is False, so Execute(12) passes DBUserID
        ''' 12 with Undo False.
        ''' </summary>
        Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional Undo As Boolean = Nothing) As ProcResult
            Dim params As New List(Of SqlClient.SqlParameter)
            Dim HashKey As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Unlike the verify-code call, DBUserID here is input only, so nothing is read
                ' back and ReturnValue is never assigned in this method.
                params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
                params.Add(Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                Dim iResult = New ProcResult With { _
                    .ProcName = "usp_Permissions_ProcessDBUser_VerifyEmailSentDateTime", _
                    .RootName = "DBUser_VerifyEmailSentDateTime", _
                    .Parameters = params, _
                    .ProcType = Constants.Enums.ProcType.PROCESS, _
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold _
                    }

                ' The indicator is shown only after the parameters are built, and the outer
                ' Finally hides it even if opening the connection throws.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim cmd As New SqlClient.SqlCommand

                Dim stopwatchStart = Date.Now.Ticks

                Try
                    _infoMessage = New Text.StringBuilder
                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_VerifyEmailSentDateTime)

                    cmd.CommandText = iResult.ProcName
                    cmd.Parameters.AddRange(params.ToArray)

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    iResult.Finalise(HashKey, stopwatchStart)

                Catch ex As SqlClient.SqlException
                    iResult.Finalise(HashKey, stopwatchStart, , , ex)
                Catch ex As Exception
                    iResult.Finalise(HashKey, stopwatchStart, , ex)
                Finally
                    iResult.Information = _infoMessage

                    ' cmd.Connection is still Nothing if OpenConn threw before it was assigned,
                    ' which is why it is checked before the handler is detached.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    CacheExpiry.ExpireProcessRelatedCache()
                    cn?.CloseConn()
                    cn.Dispose()
                    cmd.Dispose()
                End Try

                Return iResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
