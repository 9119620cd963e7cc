' Runs a stored procedure that processes a DBUser_VerifyEmailSent record for one DBUserID and
' returns a ProcResult with timing, any error and the server info messages. Execute opens a
' Framework.Connection with the constructor's credentials and collects messages through
' Proc_InfoMessage into _infoMessage. It then runs the command and finalises the result on success
' or failure. It calls CacheExpiry.ExpireProcessRelatedCache after every run, and the hourglass
' callbacks bracket the whole call.
Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_VerifyEmailSent

    Public Class API

        ''' <summary>
        ''' Set once by the constructor and read on every Execute call to open a connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        'Cache related properties
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_VerifyEmailSent"

        ''' <summary>
        ''' True only when exactly one cached item has the ID; zero or duplicate matches give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Processes a DBUser_VerifyEmailSent record.
        ''' </summary>
        Public Function Execute(Optional ByVal DBUserID As Nullable(Of Integer) = Nothing                                                                                    ) As ProcResult
            Dim ProcResult As ProcResult

            'Create a Parameter List and intilaise as required
            Dim ParameterList = New List(Of SqlClient.SqlParameter)
            Dim Right4 As String = Nothing

            'Set last action date
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'Add parameters
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                'Create a Proc Result to pass back 
                ProcResult = New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_VerifyEmailSent", .RootName = "DBUser_VerifyEmailSent", .Parameters = ParameterList, .ProcType = Constants.Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                'Run Proc here
                Dim Conn = New Framework.Connection
                Dim Comm = New SqlClient.SqlCommand

                Dim SqlStartTicks As Long = DateTime.Now.Ticks

                Try
                    _infoMessage = New StringBuilder

                    ' A failed open is thrown as a plain Exception and recorded by Catch EX, not
                    ' passed to the caller.
                    If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(Conn.ConnectionError)

                    Comm.Connection = Conn.Conn

                    Comm.CommandType = CommandType.StoredProcedure
                    Comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(21113)
                    Comm.CommandText = ProcResult.ProcName
                    Comm.Parameters.AddRange(ParameterList.ToArray)

                    AddHandler Comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' No result set or output value is read after execution.
                    Comm.ExecuteNonQuery()

                    ProcResult.Finalise(Right4, SqlStartTicks, Nothing, Nothing, Nothing)
                Catch SqlEX As SqlClient.SqlException
                    ProcResult.Finalise(Right4, SqlStartTicks, Nothing, Nothing, SqlEX)
                Catch EX As Exception
                    ProcResult.Finalise(Right4, SqlStartTicks, Nothing, EX, Nothing)
                Finally
                    ' Assigned in every outcome, so messages sent before a failure are kept.
                    ProcResult.Information = _infoMessage
                    ' Comm.Connection is Nothing when OpenConn failed, so the check skips
                    ' RemoveHandler then.
                    If Not Comm.Connection Is Nothing Then RemoveHandler Comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Expire process related cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    If Not Conn Is Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    Comm.Dispose()
                End Try

                Return ProcResult

            Finally
                ' Runs even when an exception was raised before the inner Try, so the hourglass is
                ' always hidden.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
