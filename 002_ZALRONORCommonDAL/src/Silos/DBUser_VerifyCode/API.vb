' Runs the stored procedure that checks a verification code for a database user, passing the user
' ID in and reading it back out as the call's return value. Execute builds the four parameters and
' opens a fresh connection with the stored credentials. It collects server info messages through
' Proc_InfoMessage into a per-call buffer and records the outcome, timing and any error in a
' ProcResult instead of throwing. Every path through it expires the related caches and closes the
' connection before returning, and the busy indicator is shown and hidden around the work.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_VerifyCode
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' Returns True only when exactly one cached item has the given ID. No match gives False,
        ''' and so do duplicates: two items with ID 5 make Count 2, so the result is False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "DBUser_VerifyCode"

            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional IsPasswordResetRequired As Boolean = False, Optional VerifyCode As String = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult
            Dim params As New List(Of SqlClient.SqlParameter)
            Dim HashKey As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' DBUserID is InputOutput because the procedure writes a value back into it, and
                ' that value becomes ReturnValue below.
                params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                params.Add(Helpers.ParameterHelper.CreateParameter("IsPasswordResetRequired", SqlDbType.Bit, ParameterDirection.Input, IsPasswordResetRequired))
                params.Add(Helpers.ParameterHelper.CreateParameter("VerifyCode", SqlDbType.VarChar, ParameterDirection.Input, VerifyCode))
                params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim iResult = New ProcResult With { _
                    .ProcName = "usp_Permissions_ProcessDBUser_VerifyCode", _
                    .RootName = "DBUser_VerifyCode", _
                    .Parameters = params, _
                    .ProcType = Constants.Enums.ProcType.PROCESS, _
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold _
                    }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim cmd As New SqlClient.SqlCommand

                Dim stopwatchStart = Date.Now.Ticks

                Try
                    ' The buffer is replaced on each call, so Information holds only this call's
                    ' messages.
                    _infoMessage = New Text.StringBuilder
                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_VerifyCode)

                    cmd.CommandText = iResult.ProcName
                    cmd.Parameters.AddRange(params.ToArray)

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' A NULL output becomes Nothing here, because casting DBNull.Value straight to
                    ' Integer? would throw.
                    If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        iResult.ReturnValue = CType(Nothing, Integer?)
                    Else
                        iResult.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Integer?)
                    End If

                    iResult.Finalise(HashKey, stopwatchStart)

                Catch ex As SqlClient.SqlException
                    ' SQL errors reach Finalise in a different argument slot from other
                    ' exceptions. Either way, the exception is caught and does not leave Execute.
                    iResult.Finalise(HashKey, stopwatchStart, , , ex)
                Catch ex As Exception
                    iResult.Finalise(HashKey, stopwatchStart, , ex)
                Finally
                    iResult.Information = _infoMessage

                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' This runs in Finally, so caches expire on failure too. In this namespace
                    ' CacheExpiry is the class with an empty body, so nothing is cleared.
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
