' Runs the stored procedure usp_Permissions_ProcessDBUser_Unauthorised for an optional DBUserID
' and wraps the outcome in a ProcResult. Execute builds one InputOutput parameter and opens a
' connection with the credentials given to the constructor. It runs the procedure, reads DBUserID
' back as the return value and gathers SQL info messages through Proc_InfoMessage. Errors inside
' the command block are recorded through Finalise rather than thrown. In every path the cache
' expiry runs and the command and connection are disposed.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient
Imports System.Collections.Generic

Namespace Silos.DBUser_Unauthorised

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' A new builder is created on each Execute and handed to that run's result in Finally. An
        ''' earlier result therefore keeps only its own messages.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_Unauthorised"

        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                ' Returns True only when exactly one item has the id. With two items for id 5,
                ' Count is 2 and the result is False, the same as when no item matches.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function Execute( _
                Optional DBUserID As System.Nullable(Of Int32) = Nothing _
            ) As ProcResult

            Dim _parameters As New List(Of SqlParameter)
            Dim _debugName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' InputOutput lets the procedure send a DBUserID back, which is read after
                ' execution.
                _parameters.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))

                Dim result As New ProcResult() With {
                        .ProcName = "usp_Permissions_ProcessDBUser_Unauthorised",
                        .RootName = "DBUser_Unauthorised",
                        .Parameters = _parameters,
                        .ProcType = Constants.Enums.ProcType.PROCESS
                    }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim connection As New Connection()
                Dim command As New SqlCommand()
                Dim _loadTime As Int64 = DateTime.Now.Ticks
                Try
                    _infoMessage = New StringBuilder()
                    ' A failed open is turned into an exception. The general Catch then records it
                    ' on the result instead of letting it escape.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                    command.Connection = connection.Conn
                    command.CommandType = CommandType.StoredProcedure
                    command.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(21110)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(_parameters.ToArray())
                    AddHandler command.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    command.ExecuteNonQuery()
                    ' DBNull becomes Nothing so the Nullable return value is not cast from DBNull.
                    If command.Parameters("@DBUserID").Value Is DBNull.Value Then
                        result.ReturnValue = Nothing
                    Else
                        result.ReturnValue = CType(command.Parameters("@DBUserID").Value, System.Nullable(Of Int32))
                    End If
                    result.Finalise(_debugName, _loadTime, Nothing, Nothing, Nothing)
                Catch ex As SqlException
                    ' SqlException goes in the last Finalise argument and other exceptions in the
                    ' one before it. The two kinds stay apart on the result.
                    result.Finalise(_debugName, _loadTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(_debugName, _loadTime, Nothing, ex, Nothing)
                Finally
                    result.Information = _infoMessage
                    ' A new delegate for the same method and instance compares equal, so this
                    ' removes the handler added before execution.
                    If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    ' Cache expiry sits in Finally, so it runs even when the procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    connection?.CloseConn()
                    connection.Dispose()
                    command.Dispose()
                End Try

                ' Failures inside the inner Try reach the caller only through the result, not as
                ' exceptions.
                Return result

            Finally
                ' The hourglass is hidden on every exit, including an exception thrown while the
                ' parameter is being built.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
