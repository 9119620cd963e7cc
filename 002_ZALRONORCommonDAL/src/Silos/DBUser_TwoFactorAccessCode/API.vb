' Passes a user id, an access code and a web id to a stored procedure and returns a ProcResult
' that describes the run, catching failures instead of throwing them. Execute builds the
' parameters and opens a new connection from the credentials held since construction. It gathers
' server info messages into a per-call buffer, runs the proc, and reads the DBUserID output back
' as the return value. The Finally blocks detach the handler, expire related caches, close the
' connection and hide the hourglass, whether the run succeeds or fails.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBUser_TwoFactorAccessCode
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As System.Text.StringBuilder
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_TwoFactorAccessCode"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id, so no match and a duplicate id
            ' both give False; as the Default property it is read as api(id).
            Return (From item As CacheItem In Me.CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional DBUserID As Int32? = Nothing, Optional TwoFactorAccessCode As String = Nothing, Optional WebUID As Int32? = Nothing) As ProcResult

        Dim procParams As New List(Of SqlClient.SqlParameter)
        Dim returnValue As String = Nothing
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Parameter creation sits outside the inner Try, so a failure here reaches the caller
            ' and only the outer Finally still runs. DBUserID is InputOutput so the proc can send
            ' a value back.
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TwoFactorAccessCode", SqlDbType.VarChar, ParameterDirection.Input, TwoFactorAccessCode))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim pr As New ProcResult() With {.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAccessCode", .RootName = "DBUser_TwoFactorAccessCode", .Parameters = procParams, .ProcType = Constants.Enums.ProcType.PROCESS}

            ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim connection As New Connection
            Dim command As New SqlClient.SqlCommand

            Dim start As Long = DateTime.Now.Ticks

            Try 'to execute the sql
                _infoMessage = New Text.StringBuilder

                ' A failed open becomes an ordinary exception that the generic Catch below takes,
                ' so the caller sees it in the ProcResult rather than as a throw.
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                'Setup and execute Proc
                command.Connection = connection.Conn
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21729)
                command.CommandText = pr.ProcName
                command.Parameters.AddRange(procParams.ToArray())
                ' Hooked before ExecuteNonQuery so that messages the server raises while the proc
                ' runs are caught in _infoMessage.
                AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                command.ExecuteNonQuery()
                ' A NULL output gives a Nothing ReturnValue; otherwise the value the proc wrote,
                ' for example 42, becomes ReturnValue 42.
                If command.Parameters("@DBUserID").Value Is DBNull.Value Then
                    pr.ReturnValue = Nothing
                Else
                    pr.ReturnValue = CType(command.Parameters("@DBUserID").Value, Int32?)
                End If
                pr.Finalise(returnValue, start, Nothing, Nothing, Nothing)

            Catch sex As Data.SqlClient.SqlException
                pr.Finalise(returnValue, start, Nothing, Nothing, sex)
            Catch ex As Exception
                pr.Finalise(returnValue, start, Nothing, ex, Nothing)
            Finally
                pr.Information = _infoMessage
                ' The connection is still Nothing when OpenConn failed, because it is only
                ' assigned after a successful open.
                If Not command.Connection Is Nothing Then
                    RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                If Not connection Is Nothing Then
                    connection.CloseConn()
                End If
                connection.Dispose()
                command.Dispose()
            End Try

            Return pr

        Finally
            ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
