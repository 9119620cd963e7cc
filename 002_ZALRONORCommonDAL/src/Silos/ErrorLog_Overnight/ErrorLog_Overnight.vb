Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.ErrorLog_Overnight
''' <summary>
''' Runs usp_System_ProcessErrorLog_Overnight with no parameters. Results are not cached.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Each Execute replaces this buffer, so run only one Execute at a time per instance.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

#Region "Cache"

    Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)

    ''' <summary>
    ''' Returns True only when exactly one cached item has the ID. A duplicate ID reads as False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Friend Property CacheName As String = "ErrorLog_Overnight"

#End Region ' Cache

#Region "Ctors"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region ' Ctors

    ''' <summary>
    ''' Does not have the caching mechanism implemented.
    ''' This is a dataChanging procedure
    ''' </summary>
    ''' <returns></returns>
    Public Function [Execute]() As ProcResult

        Dim procParams As New List(Of SqlParameter)

        Dim CacheID As String = Nothing

        ' this proc is supposed to be long-running. don't want calling code to time it out.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' declare proc-result. will be populated from database
            Dim procResult As New ProcResult With {
                .ProcName = "usp_System_ProcessErrorLog_Overnight",
                        .RootName = "ErrorLog_Overnight",
                        .Parameters = procParams,
                        .ProcType = Enums.ProcType.PROCESS,
                        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            ' The hourglass is hidden in the outer Finally on every path, including when building
            ' the ProcResult fails.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' get result from database
            Dim conn As New Connection
            Dim comm As New SqlCommand

            Dim startDateTime As Date = Date.Now
            Dim startTicks As Int64 = startDateTime.Ticks


            Try
                _infoMessage = New System.Text.StringBuilder
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                    _appDbCredentials.UserName, _appDbCredentials.Password)
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessErrorLog_Overnight)
                comm.CommandText = procResult.ProcName
                comm.Parameters.AddRange(procParams.ToArray)

                ' register the handler
                ' The handler is attached before ExecuteNonQuery so that informational messages,
                ' such as PRINT output raised during the run, are captured.
                AddHandler comm.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                comm.ExecuteNonQuery()


                ' success
                procResult.Finalise(CacheID, startTicks, Nothing, Nothing, Nothing)
            Catch ex As SqlException


                ' Failures are recorded in the ProcResult rather than thrown. Callers must inspect
                ' the result.
                procResult.Finalise(CacheID, startTicks, Nothing, Nothing, ex)
            Catch ex As Exception

                procResult.Finalise(CacheID, startTicks, Nothing, ex, Nothing)
            Finally

                ' Set on success and failure alike, so callers see messages printed before an
                ' error.
                procResult.Information = _infoMessage

                ' unregister the handler
                If comm.Connection IsNot Nothing Then
                    ' Connection is still Nothing if OpenConn threw before it was assigned.
                    RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' cache expiry
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                ' Runs after the related cache has been expired. That expiry also happens when the
                ' procedure failed.
                conn.Dispose()
                comm.Dispose()
            End Try

            ' return
            Return procResult
        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function ' Execute

#Region "Information messages from proc"

    ''' <summary>
    ''' Adds each server message on its own line, in the order received.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class ' API
''' <summary>
''' Class contains the sub that will expire any cached entry related to the procedure. 
''' Expiry is different from clearing cache. This enables the API to access data on the backing db's set dirty. 
''' Consumers can still access that cache till it is cleared or till it times out.
''' </summary>
''' <remarks></remarks>
Public Class CacheExpiry

    Sub New()
    End Sub

    ''' <summary>
    ''' Clears the ErrorLog cache items, since the processing procedures change the rows they hold.
    ''' It is called from a Finally block, so it also runs after a failed run.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ZALRONOR.Common.DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.ErrorLog.CacheItem)(RENNONOR.DataLayer.ErrorLog.CacheItemList)

    End Sub

End Class
End Namespace
