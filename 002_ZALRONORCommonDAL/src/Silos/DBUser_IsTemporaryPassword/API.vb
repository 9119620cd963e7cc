' Runs a stored procedure that takes one integer user ID and returns no rows, reporting the
' outcome in a ProcResult. Execute opens a connection with the constructor's credentials and
' collects any server info messages into a builder through Proc_InfoMessage. Its inner Finally
' always copies those messages to the result, detaches the handler, expires related cache and
' closes the connection. The busy indicator is shown before the connection opens and hidden on
' every exit.
Imports System.Collections.Concurrent

Namespace Silos.DBUser_IsTemporaryPassword
Public Class API


#Region " Framework Code "

#Region " Constructors / Destructors "

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)

        MyBase.New()
        _appDbCredentials = appDbCredentials

    End Sub


#End Region

#Region " Interim Cache Interface "

    ''' <summary>
    ''' CacheExists searches this list for a single item with a matching ID.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "DBUser_IsTemporaryPassword"

#End Region

#Region " Main Public API Calls "

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' DBUserID is sent as an input Int parameter; when it is left out, Nothing is passed to
    ''' CreateParameter as the value.
    ''' </summary>
    Public Function Execute(Optional DBUserID As Integer? = Nothing) As Framework.ProcResult

        Dim Result As Framework.ProcResult
        Dim SQLParameters As New List(Of SqlClient.SqlParameter)
        Dim ErrorMessage As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

            Result = New Framework.ProcResult
            Result.ProcName = "usp_Permissions_ProcessDBUser_IsTemporaryPassword"
            Result.RootName = "DBUser_IsTemporaryPassword"
            Result.Parameters = SQLParameters
            Result.ProcType = DAL.Constants.Enums.ProcType.PROCESS
            Result.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold

            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cn As New DAL.Framework.Connection
            Dim Cmd As New SqlClient.SqlCommand
            Dim OperationPerformanceTimer As Long = DateTime.Now.Ticks

            Try

                ''capture InfoMessages
                _infoMessage = New Text.StringBuilder()
                ' The builder is replaced before the connection opens, so each result's
                ' Information holds only the messages of its own call.
                cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                Cmd.Connection = cn.Conn
                Cmd.CommandType = CommandType.StoredProcedure
                ' The timeout is looked up for this procedure here and is not stored on the
                ' result.
                Cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_IsTemporaryPassword)
                Cmd.CommandText = Result.ProcName
                Cmd.Parameters.AddRange(SQLParameters.ToArray)

                ' Attached just before the call runs, so messages the procedure raises during
                ' execution are appended.
                AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                Cmd.ExecuteNonQuery()

                Result.Finalise(ErrorMessage, OperationPerformanceTimer)

            Catch sqlEx As SqlClient.SqlException

                Result.Finalise(ErrorMessage, OperationPerformanceTimer, , , sqlEx)

            Catch ex As Exception

                Result.Finalise(ErrorMessage, OperationPerformanceTimer, , ex)

            Finally

                ''capture InfoMessage
                Result.Information = _infoMessage
                ' Cmd.Connection is still Nothing if OpenConn threw, and in that case no handler
                ' was attached.
                If Cmd.Connection IsNot Nothing Then RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Related cache is expired whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()
                cn?.CloseConn()
                cn.Dispose()
                Cmd.Dispose()

            End Try

            Return Result

        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region " CallBacks "

    ''' <summary>
    ''' Appends each server message on its own line to the builder for the current call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Instance state that Execute replaces at the start of each call.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

#End Region

End Class
End Namespace
