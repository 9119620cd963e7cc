' Runs the stored procedure that processes a user's password reset request and returns a
' ProcResult describing the outcome. Execute builds the three input parameters and opens a
' connection using the credentials given to the constructor. While the procedure runs,
' Proc_InfoMessage gathers any server messages into a buffer. SQL errors and other exceptions are
' recorded in the result instead of being rethrown. After every attempt, whether it succeeded or
' failed, CacheExpiry empties the caches of the other silos, and hourglass callbacks bracket the
' whole call.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports System.Data.SqlClient

#Disable Warning IDE1006 'Naming Styles'

Namespace Silos.DBUser_PasswordResetRequest
    ''' <summary>
    ''' Public Class exposing this Silo externally
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced with a new buffer at the start of each Execute call and then assigned to that
        ''' call's result, so each result's Information holds only the messages from its own call.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_PasswordResetRequest"

#Region "API Execute Method"

        ''' <summary>
        ''' Returns True only when exactly one cached item has the given id. No match gives False,
        ''' and two items sharing the id also give False, because Count is then 2.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' IsMissingLogin defaults to Nothing, which for a Boolean means False, so when the
        ''' argument is omitted the bit parameter is sent as 0.
        ''' </summary>
        Public Function Execute(Optional DBUserID As Integer? = Nothing,
            Optional WebUID As Integer? = Nothing,
            Optional IsMissingLogin As Boolean = Nothing) As ProcResult

            Dim SqlParams As New List(Of SqlClient.SqlParameter)
            ' Stays Nothing for the whole call, so this process call is always finalised without a
            ' cache key.
            Dim CacheKey As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                SqlParams.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
                SqlParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                SqlParams.Add(ParameterHelper.CreateParameter("IsMissingLogin", SqlDbType.Bit, ParameterDirection.Input, IsMissingLogin))

                Dim ProcResult As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_PasswordResetRequest",
                    .RootName = "DBUser_PasswordResetRequest",
                    .Parameters = SqlParams, .ProcType = ProcType.PROCESS}

                ' The null-conditional Invoke does nothing when no hourglass callback is assigned;
                ' the outer Finally hides the hourglass again on every exit.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim Conn As New Connection
                Dim sqlComm As New SqlCommand
                Dim ProcStart As Long = Date.Now.Ticks

                Try
                    _infoMessage = New StringBuilder
                    If Not Conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then
                        ' A failed open is turned into an exception so that the general Catch
                        ' records it in the result instead of letting it escape.
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    sqlComm.Connection = Conn.Conn
                    sqlComm.CommandType = CommandType.StoredProcedure

                    ' The timeout comes from a data layer lookup rather than being fixed here.
                    sqlComm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(21106)
                    sqlComm.CommandText = ProcResult.ProcName
                    sqlComm.Parameters.AddRange(SqlParams.ToArray)

                    ' Attached before execution so that messages the server raises while the
                    ' procedure runs are appended to _infoMessage.
                    AddHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlComm.ExecuteNonQuery()

                    ProcResult.Finalise(CacheKey, ProcStart, Nothing, Nothing, Nothing)

                Catch SQLEx As SqlException
                    ' SQL errors go into a different Finalise argument from other exceptions.
                    ' Neither kind is rethrown, so callers must check the returned result.
                    ProcResult.Finalise(CacheKey, ProcStart, Nothing, Nothing, SQLEx)
                Catch ex As Exception
                    ProcResult.Finalise(CacheKey, ProcStart, Nothing, ex, Nothing)
                Finally
                    ProcResult.Information = _infoMessage

                    ' Removing the handler stops the connection from keeping a reference to this
                    ' instance after the call.
                    If sqlComm.Connection IsNot Nothing Then RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Because this runs in Finally, the other silos' caches are emptied even when
                    ' the procedure failed or the connection never opened.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                    sqlComm.Dispose()
                End Try

                Return ProcResult

            Finally
                ' This Finally covers the whole method, including parameter building, so the
                ' hourglass is hidden both on a normal return and when an exception escapes.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            'handle message 
            _infoMessage.AppendLine(e.Message)
        End Sub

        ''' <summary>
        ''' The credentials are stored and reused to open a new connection on each Execute call.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials

        End Sub

#End Region

    End Class

End Namespace

#Enable Warning IDE1006 ' Naming Styles
