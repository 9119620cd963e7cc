' Runs the user-role security refresh procedure and then clears the permission-related caches.
' Execute opens a connection and hooks its InfoMessage event, so Proc_InfoMessage appends each
' server message to _infoMessage. It then runs the procedure with no parameters and returns a
' ProcResult that carries those messages as Information. The cache clearing sits in the Finally
' block, so it runs whether the procedure succeeded or failed.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.DBUserRoleSecurity_Refresh

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Reset at the start of each Execute and filled by Proc_InfoMessage while the procedure
        ''' runs; the same builder ends up in the returned result.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserRoleSecurity_Refresh"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Success or failure is recorded through Finalise on the returned ProcResult, so
        ''' exceptions from the procedure are caught rather than passed on to the caller.
        ''' </summary>
        Public Function Execute() As ProcResult

            ' Stays empty, so the procedure is called with no parameters.
            Dim Params As List(Of SqlParameter) = New List(Of SqlParameter)

            Dim UserName As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' NO LINQ PARAMS ON PROCESS - EVER
                ' DEFINE PROC RESULT BELOW AS PROCESS TYPE WITH NO LINQ

                Dim result = New ProcResult With {
                   .ProcName = "usp_Permissions_ProcessDBUserRoleSecurity_Refresh",
                   .RootName = "DBUserRoleSecurity_Refresh",
                   .Parameters = Params,
                   .ProcType = Constants.Enums.ProcType.PROCESS,
                   .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                'LOGIC 
                Dim dbConnection As New Connection
                Dim command As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks

                Try
                    _infoMessage = New StringBuilder

                    dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    command.Connection = dbConnection.Conn
                    command.CommandType = CommandType.StoredProcedure
                    command.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUserRoleSecurity_Refresh)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(Params.ToArray)

                    ' Attached before ExecuteNonQuery so that messages the procedure raises, such
                    ' as PRINT output, are collected.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    command.ExecuteNonQuery()

                    result.Finalise(UserName, startTicks, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    result.Finalise(UserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(UserName, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Assigned in Finally so that the result also carries any messages received
                    ' before a failure.
                    result.Information = _infoMessage
                    If command.Connection IsNot Nothing Then
                        ' Detached while the connection still exists, before it is closed and
                        ' disposed.
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs even when the procedure failed, so the cached reads are dropped in
                    ' every case.
                    CacheExpiry.ExpireProcessRelatedCache()
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                    command.Dispose()
                End Try

                Return result

            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Passes the cache lists of six data-layer silos to Helpers.Extensions.Clear. One of them
        ''' is the list held by DataLayer.DBUserRoleSecurity_List, so that silo's next Get finds no
        ''' cached set and queries the database.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList)
            Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList)
            Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList)
            Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList)
            Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)
            Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList)

        End Sub


    End Class

End Namespace
