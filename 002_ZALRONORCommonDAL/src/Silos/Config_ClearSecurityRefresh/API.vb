' Runs the usp_Permissions_ProcessConfig_ClearSecurityRefresh stored procedure with no parameters
' and returns a ProcResult describing the outcome. Execute opens a connection from the credentials
' given at construction, gathers the server's info messages through Proc_InfoMessage into
' _infoMessage, then finalises the result. Cache expiry, handler removal and connection cleanup
' run in a Finally, and the busy callbacks wrap the whole call.
#Region " Namespace + Messaging list "

Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Config_ClearSecurityRefresh

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute, appended to by Proc_InfoMessage, and handed to
        ''' result.Information.
        ''' </summary>
        Private _infoMessage As StringBuilder

#End Region

#Region " Cache properties "

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_ClearSecurityRefresh"

        ''' <summary>
        ''' True only when exactly one cached item has the id, so no match or a duplicate both give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Execute method "

        Public Function Execute() As ProcResult
            Dim lParameters As New List(Of SqlClient.SqlParameter)
            Dim message As String = Nothing

            ' Recorded before anything can fail, so even a failed call counts as activity.
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Created before the inner Try so every outcome, success or error, can be written
                ' into the same result.
                Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessConfig_ClearSecurityRefresh", .RootName = "Config_ClearSecurityRefresh", .Parameters = lParameters, .ProcType = Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

                If Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                End If

                Dim cn As New Connection
                Dim cm As New SqlClient.SqlCommand
                ' Taken before the connection opens, so the timing passed to Finalise includes the
                ' open.
                Dim startTicks = DateTime.Now.Ticks
                Try
                    _infoMessage = New StringBuilder
                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cm.Connection = cn.Conn
                    cm.CommandType = CommandType.StoredProcedure
                    cm.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessConfig_ClearSecurityRefresh)
                    cm.CommandText = result.ProcName
                    cm.Parameters.AddRange(lParameters.ToArray)

                    ' Attached before the command runs so server messages raised during execution
                    ' are captured.
                    AddHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cm.ExecuteNonQuery()
                    result.Finalise(message, startTicks)

                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors go in a different Finalise argument from other exceptions;
                    ' neither is rethrown, so callers check the returned result.
                    result.Finalise(message, startTicks, , , sqlEx)
                Catch ex As Exception
                    result.Finalise(message, startTicks, , ex)
                Finally
                    result.Information = _infoMessage
                    ' The connection is still Nothing if OpenConn failed before the assignment,
                    ' and then there is no handler to remove.
                    If cm.Connection IsNot Nothing Then
                        RemoveHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs whether the procedure succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    cn?.CloseConn()
                    cn.Dispose()
                    cm.Dispose()
                End Try
                Return result

            Finally
                ' The outer Finally hides the busy indicator even if building the result or
                ' opening the connection throws.
                If Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then
                    Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
                End If
            End Try
        End Function
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
