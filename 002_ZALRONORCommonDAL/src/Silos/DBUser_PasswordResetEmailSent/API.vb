' Runs one stored procedure that processes the password-reset-email-sent state for an optional
' database user ID and returns its outcome as a ProcResult. Execute builds the parameter, opens a
' connection with the credentials given at construction, and runs the command while
' Proc_InfoMessage gathers server messages into a per-call buffer. Success and both exception
' paths finalise the same result, then process-related cache expiry and cleanup run regardless.
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers


Namespace Silos.DBUser_PasswordResetEmailSent


    Public Class API


        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_PasswordResetEmailSent"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; none or duplicates both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Dim itemList = From item In CacheItemList Where item.CacheItemID = id
                Return itemList.Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Public Function Execute(Optional DBUserID As Integer? = Nothing) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            ' Never assigned here, so Finalise always receives Nothing as the cache key.
            Dim cacheKey As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_Permissions_ProcessDBUser_PasswordResetEmailSent",
                    .RootName = "DBUser_PasswordResetEmailSent",
                    .Parameters = parameters,
                    .ProcType = ProcType.PROCESS,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim executionStart As Long = DateTime.Now.Ticks
                Try
                    ' Created before the connection opens, so the Finally block can read a buffer
                    ' even when opening fails.
                    _infoMessage = New StringBuilder
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_PasswordResetEmailSent)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached just before execution so messages raised during ExecuteNonQuery
                    ' reach the buffer; detached in Finally so repeated calls do not stack
                    ' handlers.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    result.Finalise(cacheKey, executionStart)
                Catch sqlex As SqlException
                    result.Finalise(cacheKey, executionStart, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    result.Finalise(cacheKey, executionStart, Nothing, ex, Nothing)
                Finally
                    result.Information = _infoMessage
                    ' The connection stays Nothing if OpenConn throws before assignment, so
                    ' removal is skipped then.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                    cmd.Dispose()
                End Try
                ' Returned inside the outer Try so the hourglass is hidden on every exit,
                ' including exceptions.
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            ' Each server message lands on its own line in the call's buffer.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
