' Runs the usp_System_ProcessDBUser_ClearPasswordReset stored procedure with no parameters and
' returns a ProcResult that describes the outcome. Execute opens a connection from the credentials
' given to the constructor. It attaches Proc_InfoMessage so that server PRINT and informational
' messages collect in _infoMessage, then copies that text onto the result. Errors raised while
' opening the connection or executing the procedure are caught and passed to Finalise rather than
' thrown. Whatever the outcome, Execute expires process-related cache and closes the connection,
' and the hourglass callbacks are shown and hidden around the call.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_ClearPasswordReset
    Public Class API

        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

        Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Replaced at the start of each Execute and filled by Proc_InfoMessage; it is instance
        ''' state shared by every call on this object.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "DBUser_ClearPasswordReset"

        ''' <summary>
        ''' True only when exactly one item in CacheItemList has the given id, so both no match and
        ''' duplicates give False; being Default, it reads as api(id).
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As ZALRONOR.Common.DAL.Framework.CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#Region "Execute"

        ''' <summary>
        ''' The result is built before the connection opens, so even a failed open returns a
        ''' ProcResult carrying ProcName, RootName and the error passed to Finalise.
        ''' </summary>
        Public Function Execute() As ZALRONOR.Common.DAL.Framework.ProcResult

            ' An empty list: the same instance is stored on the result as Parameters and added to
            ' the command.
            Dim procedureParameters = New List(Of SqlClient.SqlParameter)
            Dim tableName As String = Nothing

            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                Dim result As New ZALRONOR.Common.DAL.Framework.ProcResult With {.ProcName = "usp_System_ProcessDBUser_ClearPasswordReset" _
                                                      , .RootName = "DBUser_ClearPasswordReset" _
                                                      , .Parameters = procedureParameters _
                                                      , .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS}

                ' Shown inside the outer Try, so the outer Finally hides it even if a later step
                ' throws.
                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim databaseConnection As New ZALRONOR.Common.DAL.Framework.Connection
                Dim sqlCommand As New SqlClient.SqlCommand
                ' Ticks taken before the connection opens and passed to Finalise on every path.
                Dim startDateTime As Long = DateTime.Now.Ticks
                Try
                    ' A fresh builder on each call keeps messages from earlier runs out of this
                    ' result.
                    _infoMessage = New Text.StringBuilder

                    'Always revisit the database to retrieve cached data.
                    If Not databaseConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(databaseConnection.ConnectionError)
                    End If

                    sqlCommand.Connection = databaseConnection.Conn
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the data layer lookup, not from a fixed value.
                    sqlCommand.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21117)
                    sqlCommand.CommandText = result.ProcName
                    sqlCommand.Parameters.AddRange(procedureParameters.ToArray) 'add the parameters to the command object

                    'Add a handler to capture the print statements
                    ' Attached before ExecuteNonQuery so that PRINT and low-severity messages
                    ' raised during the call are captured.
                    AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' No return value is used; the outcome is reported through exceptions and
                    ' captured info messages.
                    sqlCommand.ExecuteNonQuery()

                    result.Finalise(tableName, startDateTime, Nothing, Nothing, Nothing)

                Catch ex As SqlClient.SqlException
                    result.Finalise(tableName, startDateTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(tableName, startDateTime, Nothing, ex, Nothing)
                Finally
                    ' Assigned in Finally, so messages captured before a failure still reach the
                    ' result; if the open failed, it is the empty builder.
                    result.Information = _infoMessage
                    'Remove the event handler
                    If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Runs on success and failure alike, including when the connection never
                    ' opened.
                    CacheExpiry.ExpireProcessRelatedCache() 'Expire anything in the DataLayer that will have been changed by the process

                    ' The connection is closed and disposed on every outcome; the command is
                    ' disposed after it.
                    If databaseConnection IsNot Nothing Then databaseConnection.CloseConn()
                    databaseConnection.Dispose()
                    sqlCommand.Dispose()

                End Try

                Return result
            Finally
                ' Hides the hourglass on every exit, including a throw from the inner Finally.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Handler for the connection's InfoMessage event, attached only around ExecuteNonQuery;
        ''' each message becomes one line in _infoMessage.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace
