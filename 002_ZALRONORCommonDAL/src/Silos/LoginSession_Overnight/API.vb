' Runs one parameterless stored procedure as a process call and returns a ProcResult that records
' the outcome and any informational messages the server sent while it ran. Execute opens a
' connection, attaches Proc_InfoMessage to it, runs the command and calls Finalise with the
' SqlException, the general exception or neither. In its Finally block it copies the collected
' messages onto the result, detaches the handler, clears the LoginSession and UnauthorisedSession
' caches, and closes and disposes the connection and command. The _infoMessage builder is shared
' between Execute and the handler, and Execute replaces it at the start of each call.
Imports ZALRONOR.Common.DAL.Framework
Imports CommonHelpers = ZALRONOR.Common.Helpers

Namespace Silos.LoginSession_Overnight

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Filled only by Proc_InfoMessage while a command from Execute is running, then handed to
        ''' the result in Execute's Finally block.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "LoginSession_Overnight"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the ID, so zero matches or duplicate
                ' IDs both give False.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        Public Function Execute() As ProcResult

            Dim procResult As ProcResult
            Dim sqlParameterList As New List(Of SqlClient.SqlParameter)
            Dim returnValue As String = Nothing

            ' Stamped before any database work, so a failed call still counts as activity.
            CommonHelpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                procResult = New ProcResult With
                                {
                                    .ProcName = "usp_System_ProcessLoginSession_Overnight",
                                    .RootName = "LoginSession_Overnight",
                                    .Parameters = sqlParameterList,
                                    .ProcType = Constants.Enums.ProcType.PROCESS,
                                    .PerformanceLogThreshold = CommonHelpers.RENNONOR.DataLayer.PerformanceLogThreshold
                                }
                ' Does nothing when no handler is assigned; the matching Hide call sits in the
                ' outer Finally so it runs even if building the command throws.
                CommonHelpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim connection As New DAL.Framework.Connection
                Dim sqlCommand As New SqlClient.SqlCommand
                ' Taken before the connection opens, so the timing passed to Finalise includes the
                ' time spent connecting.
                Dim serverStartTick As Long = DateTime.Now.Ticks

                Try
                    ' A fresh builder for each call keeps messages from an earlier run out of this
                    ' result.
                    _infoMessage = New System.Text.StringBuilder

                    connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    sqlCommand.Connection = connection.Conn
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    sqlCommand.CommandTimeout = CommonHelpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessLoginSession_Overnight)
                    sqlCommand.CommandText = procResult.ProcName
                    sqlCommand.Parameters.AddRange(sqlParameterList.ToArray)

                    ' Attached after the command has its connection, so messages raised during
                    ' ExecuteNonQuery are appended to _infoMessage.
                    AddHandler sqlCommand.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                    sqlCommand.ExecuteNonQuery()

                    procResult.Finalise(returnValue, serverStartTick)

                Catch ex As SqlClient.SqlException

                    ' Failures are recorded on the result rather than rethrown: a SqlException
                    ' goes in the fifth argument and any other exception in the fourth.
                    procResult.Finalise(returnValue, serverStartTick, Nothing, Nothing, ex)

                Catch ex As Exception

                    procResult.Finalise(returnValue, serverStartTick, Nothing, ex, Nothing)

                Finally

                    procResult.Information = _infoMessage
                    If sqlCommand.Connection IsNot Nothing Then
                        RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs in Finally, so the two dependent caches are cleared even when the
                    ' procedure fails.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If connection IsNot Nothing Then connection.CloseConn()

                    connection.Dispose()
                    sqlCommand.Dispose()

                End Try

                Return procResult

            Finally

                CommonHelpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)

            _infoMessage.AppendLine(e.Message)

        End Sub

    End Class

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.LoginSession.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList)
        End Sub

    End Class

End Namespace
