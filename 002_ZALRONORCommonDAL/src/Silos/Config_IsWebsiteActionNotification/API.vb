Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Text
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace Silos.Config_IsWebsiteActionNotification
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_IsWebsiteActionNotification"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Runs the procedure that switches website action notifications, collects server info
        ''' messages into the result, then clears the related caches.
        ''' </summary>
        Public Function Execute(Optional ByVal IsWebsiteActionNotification As Boolean = False) As ProcResult
            Dim procParameterList As New List(Of SqlParameter)
            Dim lastSQLStatement As String = Nothing
            ' Activity is recorded before the call, even if the call then fails.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' NameOf ties the SQL parameter name to this argument's name. Renaming the
                ' argument renames the parameter sent to the procedure.
                procParameterList.Add(ParameterHelper.CreateParameter(NameOf(IsWebsiteActionNotification), SqlDbType.Bit, ParameterDirection.Input, IsWebsiteActionNotification))
                Dim procResult = New ProcResult With {.ProcName = "usp_ProcessConfig_IsWebsiteActionNotification", .RootName = "Config_IsWebsiteActionNotification", .Parameters = procParameterList, .ProcType = Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
                If RENNONOR.ShowDALHourGlass IsNot Nothing Then
                    RENNONOR.ShowDALHourGlass.Invoke()
                End If
                Dim dbConn As New Connection
                Dim sqlComm As New SqlCommand
                Dim SQLStart As Long = Date.Now.Ticks
                Try
                    dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    With sqlComm
                        .Connection = dbConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(19783)
                        .CommandText = procResult.ProcName
                        .Parameters.AddRange(procParameterList.ToArray)
                        ' A new builder per call holds only this run's messages. The handler is
                        ' attached just before execution so that no message is missed.
                        _infoMessage = New StringBuilder
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
                        .ExecuteNonQuery()
                    End With
                    procResult.Finalise(lastSQLStatement, SQLStart)
                Catch ex As SqlException
                    procResult.Finalise(lastSQLStatement, SQLStart, Nothing, Nothing, ex)
                Catch ex As Exception
                    procResult.Finalise(lastSQLStatement, SQLStart, Nothing, ex)
                Finally
                    procResult.Information = _infoMessage
                    ' The handler is removed only when a connection was assigned. Detaching it
                    ' stops the connection from holding a reference to this object.
                    If sqlComm.Connection IsNot Nothing Then
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Caches are cleared even when the procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    dbConn.CloseConn()
                    dbConn.Dispose()
                End Try
                Return procResult
            Finally
                If RENNONOR.HideDALHourGlass IsNot Nothing Then
                    RENNONOR.HideDALHourGlass.Invoke()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Appends each server message as a line. It runs only while attached during Execute.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
