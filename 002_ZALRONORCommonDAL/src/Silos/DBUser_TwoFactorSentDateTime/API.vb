' Runs the stored procedure usp_Permissions_ProcessDBUser_TwoFactorSentDateTime for one user id,
' with an Undo bit, and reports the outcome through a ProcResult. Execute builds both parameters,
' opens a connection from the credentials stored by the constructor, and collects server info
' messages through Proc_InfoMessage into _infoMessage. Errors are recorded through Finalise, not
' rethrown. Cleanup always attaches the messages, detaches the handler, calls this namespace's
' CacheExpiry, and closes the connection, all inside the hourglass show and hide.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.DateTime
Imports System.Text

Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_TwoFactorSentDateTime
Public Class API

    ' Caching - Start

    '*****************************
    ' Type specific functionality
    '*****************************

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_TwoFactorSentDateTime"

    ' Caching - End


    Private ReadOnly _appDbCredentials As AppDBCredentials
    ' Information
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' Compares the number of matches with exactly 1, so a duplicated id reads as False, just like
    ''' a missing one.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Undo defaults to False, so a call with no arguments sends a null DBUserID and Undo = 0.
    ''' </summary>
    Public Function Execute(
        Optional ByVal DBUserID As Integer? = Nothing,
        Optional ByVal Undo As Boolean = False) As ProcResult


        Dim lproperties As List(Of SqlClient.SqlParameter) = New List(Of SqlParameter)
        Dim errMessage As String = Nothing
        RENNONOR.LastActivityDateTime = Now

        Try


            ' SqlDbType.Int matches the nullable Integer argument.
            lproperties.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
            ' Sent as a bit parameter, so True becomes 1 and False becomes 0.
            lproperties.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

            Dim procResult As ProcResult = New ProcResult() With { _
				.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorSentDateTime", _
				.RootName = "DBUser_TwoFactorSentDateTime", _
				.Parameters = lproperties, _
				.ProcType = ProcType.PROCESS, _
				.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold _
			}

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            Dim start As Long = Now.Ticks


            Try
                ' Reset for each call because the handler appends to this shared instance field.
                _infoMessage = New StringBuilder

                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_TwoFactorSentDateTime)
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(lproperties.ToArray)

                ' Server info messages raised while the procedure runs are appended by
                ' Proc_InfoMessage.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' Output results
                procResult.Finalise(errMessage, start, Nothing, Nothing, Nothing)


            Catch exSql As SqlException
                ' Either catch branch still reaches the Return below, so callers must inspect the
                ' ProcResult for failure.
                procResult.Finalise(errMessage, start, Nothing, Nothing, exSql)
            Catch ex As Exception
                procResult.Finalise(errMessage, start, Nothing, ex, Nothing)
            Finally
                procResult.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on both success and failure, after the handler is removed and before the
                ' connection closes.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                cmd.Dispose()
            End Try
            Return procResult

        Finally
            ' Hides the hourglass on every path, including exceptions thrown before the inner Try.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Appends each message on its own line, in the order the server sends them.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
