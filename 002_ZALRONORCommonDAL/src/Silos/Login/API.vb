' Runs the usp_Permissions_ProcessLogin stored procedure once per call, with no caching, and
' returns a ProcResult. The DBUserID parameter is sent both ways, and its value after execution
' becomes ReturnValue. Server info messages raised during the call are collected through the
' connection's InfoMessage event into a StringBuilder field, which Proc_InfoMessage appends to.
' They are then attached to the result whether or not the call succeeded. After every run,
' process-related caches are expired and the connection and command are released.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Login
    Public Class API

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Login"

        ''' <summary>
        ''' Reset at the start of each Execute call. Until the first call it is Nothing, so
        ''' Proc_InfoMessage relies on Execute having created it.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A null DBUserID is sent in and may be replaced by the procedure. A DBNull coming back
        ''' becomes a ReturnValue of Nothing.
        ''' </summary>
        Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing, Optional ByVal ProcessID As Integer? = Nothing, Optional ByVal DeviceName As String = Nothing, Optional ByVal IsTrustDevice As Boolean = False, Optional ByVal TwoFactorTypeID As Integer? = Nothing) As ProcResult

            Dim sqlParameters = New List(Of SqlParameter)
            Dim procAccessLogGuid As String = Nothing


            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'Add each parameter to the list
                sqlParameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                ' Every parameter except DBUserID is input only, so only DBUserID is read back
                ' after execution.
                sqlParameters.Add(ParameterHelper.CreateParameter("ProcessID", SqlDbType.Int, ParameterDirection.Input, ProcessID))
                sqlParameters.Add(ParameterHelper.CreateParameter("DeviceName", SqlDbType.VarChar, ParameterDirection.Input, DeviceName))
                sqlParameters.Add(ParameterHelper.CreateParameter("IsTrustDevice", SqlDbType.Bit, ParameterDirection.Input, IsTrustDevice))
                sqlParameters.Add(ParameterHelper.CreateParameter("TwoFactorTypeID", SqlDbType.Int, ParameterDirection.Input, TwoFactorTypeID))

                Dim result As New ProcResult()
                result.ProcName = "usp_Permissions_ProcessLogin"
                result.RootName = "Login"

                result.Parameters = sqlParameters
                ' Marks the result as a process call rather than a data fetch.
                result.ProcType = Enums.ProcType.PROCESS

                'Start the hourglass
                RENNONOR.ShowDALHourGlass?.Invoke()

                'Do the Proc here
                Dim dbConnection As New Connection
                Dim command As New SqlCommand
                ' Tick count of the current time; it is passed to every Finalise call as this
                ' run's access ID.
                Dim procAccessID As Long = Date.Now.Ticks

                Try
                    _infoMessage = New StringBuilder
                    'open conn
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    'sql command
                    command.Connection = dbConnection.Conn
                    command.CommandType = System.Data.CommandType.StoredProcedure
                    ' The timeout is looked up by a numeric key on each call; no cache item stores
                    ' it, unlike the cached silos.
                    command.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(21115)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(sqlParameters.ToArray)

                    'execute stored procedure
                    ' The handler is attached only for this execution and removed in Finally, so
                    ' handlers do not pile up on the connection.
                    AddHandler command.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    ' The procedure returns no result set. Output values arrive through the
                    ' parameters and messages arrive through the InfoMessage handler.
                    command.ExecuteNonQuery()

                    'get SQL RETURN variable value
                    If command.Parameters("@DBUserID").Value Is DBNull.Value Then
                        result.ReturnValue = Nothing
                    Else
                        ' DirectCast needs the value to already be an Integer. Any other type
                        ' throws InvalidCastException, which the general catch records through
                        ' Finalise.
                        result.ReturnValue = DirectCast(command.Parameters("@DBUserID").Value, Integer)
                    End If

                    result.Finalise(procAccessLogGuid, procAccessID, Nothing, Nothing, Nothing)

                Catch sqlEx As SqlException
                    result.Finalise(procAccessLogGuid, procAccessID, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    result.Finalise(procAccessLogGuid, procAccessID, Nothing, ex, Nothing)
                Finally
                    ' Set in Finally, so messages printed before a failure are still returned to
                    ' the caller.
                    result.Information = _infoMessage
                    ' If OpenConn failed, no connection was assigned and no handler was added, so
                    ' there is nothing to remove.
                    If command.Connection IsNot Nothing Then
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    'Clear affected caches
                    CacheExpiry.ExpireProcessRelatedCache()

                    If dbConnection IsNot Nothing Then
                        dbConnection.CloseConn()
                    End If

                    dbConnection.Dispose()
                    command.Dispose()
                End Try

                Return result
            Finally
                ' If building the parameters throws, the exception leaves Execute uncaught, but
                ' the hourglass is still hidden here.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            ' The InfoMessage event fires for PRINT output and low-severity messages from the
            ' server. Each message is added as its own line.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
