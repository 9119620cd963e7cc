' Runs the stored procedure usp_ProcessJob_UnMarkAsComplete for an optional job ID and wraps the
' outcome in a ProcResult. Execute builds an InputOutput parameter and opens a connection with the
' credentials given to the constructor. While the command runs, Proc_InfoMessage collects server
' messages into a buffer. Execute then reads the parameter back and finalises the result as a
' success, a SQL failure or another failure. Whatever the outcome, it clears related caches
' through CacheExpiry, and the hourglass show and hide callbacks bracket the whole call.
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Job_UnMarkAsComplete
Public Class API

    ''' <summary>
    ''' Used to open a new connection on every Execute call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Replaced with a fresh buffer at the start of each Execute and handed to result.Information
    ''' in the Finally block, so each result carries only its own messages.
    ''' </summary>
    Dim _infoMessage As StringBuilder
    ''' <summary>
    ''' Attached to the connection's InfoMessage event only while the command runs, and appends each
    ''' server message as a separate line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Exists "

    Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID, so both zero matches and
            ' duplicate matches give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Add To Cache "

    Friend Property CacheItemList() As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "Job_UnMarkAsComplete"

#End Region

#Region " Execute "

    ''' <summary>
    ''' Errors are not thrown to the caller. They are recorded in the returned ProcResult through
    ''' Finalise, and ReturnValue holds whatever the procedure left in the JobID parameter.
    ''' </summary>
    Public Function Execute(
        Optional ByVal JobID As Integer? = Nothing
        ) As ProcResult
        Dim SQLParameters As New List(Of SqlClient.SqlParameter)
        Dim ErrorDescription As String = Nothing
        ' Stamped before any database work, so activity is recorded even when the call fails.
        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Dim result As ProcResult

        Try

            ' InputOutput lets the procedure write a value back into the same parameter, which is
            ' read after ExecuteNonQuery.
            SQLParameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.InputOutput, JobID))

            ' create result.
            result = New ProcResult With
                {
                    .ProcName = "usp_ProcessJob_UnMarkAsComplete",
                    .RootName = "Job_UnMarkAsComplete",
                    .Parameters = SQLParameters,
                    .ProcType = DAL.Constants.Enums.ProcType.PROCESS,
                    .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

            ' The null-conditional call does nothing when no handler is set, and the matching hide
            ' sits in the outer Finally so it runs even if an exception escapes.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlClient.SqlCommand
            Dim OperationStartTime As Long = Date.Now.Ticks
            Try
                _infoMessage = New StringBuilder
                ' connect.
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessJob_UnMarkAsComplete)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(SQLParameters.ToArray)

                ' setup connection events.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' The parameter is looked up by the name "@JobID", and DBNull is mapped to Nothing
                ' because a cast from DBNull to Integer? would throw.
                If cmd.Parameters("@JobID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = CType(cmd.Parameters("@JobID").Value, Integer?)
                End If
                ' no error, finalise result.
                result.Finalise(ErrorDescription,
                                OperationStartTime)

            Catch sqlEx As SqlClient.SqlException
                ' SQL error, finalise result.
                result.Finalise(ErrorDescription,
                                OperationStartTime,
                                sqlException:=sqlEx)

            Catch ex As Exception
                ' Non-SQL error, finalise result.
                result.Finalise(ErrorDescription,
                                OperationStartTime,
                                exception:=ex)

            Finally
                ' Assigned on success and failure alike, so messages raised before an error still
                ' reach the caller.
                result.Information = _infoMessage

                ' Detaching stops the connection from keeping a reference to this instance after
                ' the call.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Invalidate related cache entries.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
                cmd.Dispose()
            End Try
            Return result
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region


End Class
End Namespace
