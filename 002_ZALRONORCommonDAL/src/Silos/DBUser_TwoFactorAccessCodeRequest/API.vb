' Sends a single user id to a stored procedure and returns a ProcResult that describes the run,
' with SQL and other failures caught into that result. Each Execute opens its own connection from
' the constructor's credentials and gathers server info messages. In its Finally it clears a wide
' set of related caches before closing the connection.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBUser_TwoFactorAccessCodeRequest
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As System.Text.StringBuilder
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_TwoFactorAccessCodeRequest"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts the matching ids and expects exactly one, so zero or repeated entries give
            ' False.
            Return (From item As CacheItem In Me.CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional DBUserID As Int32? = Nothing) As ProcResult

        Dim procParams As New List(Of SqlClient.SqlParameter)
        Dim returnValue As String = Nothing
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' The parameter is Input only: nothing is read back after the run, so this code sets
            ' no return value on the ProcResult.
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

            Dim pr As New ProcResult() With {.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest", .RootName = "DBUser_TwoFactorAccessCodeRequest", .Parameters = procParams, .ProcType = Constants.Enums.ProcType.PROCESS}

            ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim connection As New Connection
            Dim command As New SqlClient.SqlCommand

            Dim start As Long = DateTime.Now.Ticks

            Try 'to execute the sql
                ' Reset on each call, so the result's Information holds only the messages from
                ' this run on this instance.
                _infoMessage = New Text.StringBuilder

                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                'Setup and execute Proc
                command.Connection = connection.Conn
                command.CommandType = CommandType.StoredProcedure
                ' The timeout comes from the data layer's GetQueryTimeout rather than from the
                ' command's default.
                command.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21730)
                command.CommandText = pr.ProcName
                command.Parameters.AddRange(procParams.ToArray())
                AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                command.ExecuteNonQuery()

                pr.Finalise(returnValue, start, Nothing, Nothing, Nothing)

            Catch sex As Data.SqlClient.SqlException
                ' SqlException is caught first so it reaches Finalise in its own argument; any
                ' other exception goes in the argument before it.
                pr.Finalise(returnValue, start, Nothing, Nothing, sex)
            Catch ex As Exception
                pr.Finalise(returnValue, start, Nothing, ex, Nothing)
            Finally
                pr.Information = _infoMessage
                If Not command.Connection Is Nothing Then
                    RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs in Finally, so the caches are cleared even when the proc fails or the
                ' connection never opened.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not connection Is Nothing Then
                    connection.CloseConn()
                End If
                connection.Dispose()
                command.Dispose()
            End Try

            Return pr

        Finally
            ' Paired with ShowDALHourGlass. The null-conditional call does nothing when no handler
            ' is assigned, and it runs even if parameter setup threw.
            ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
