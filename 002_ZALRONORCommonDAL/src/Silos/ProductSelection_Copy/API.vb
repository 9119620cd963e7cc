' Runs the usp_ProcessProductSelection_Copy stored procedure with five optional values and returns
' a ProcResult holding the NewProductID output, the timing and any PRINT messages. Execute builds
' the parameters, opens a Connection from the stored credentials, attaches Proc_InfoMessage so
' server messages collect in _infoMessage, and runs the command. Errors raised once the command is
' being set up are caught and recorded in the result instead of thrown. After each run, whether or
' not it succeeded, CacheExpiry.ExpireProcessRelatedCache empties the related caches, and the
' connection and command are released.
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductSelection_Copy
''' <summary>Provides the interface to the underlying table</summary>
Public Class API

#Region "Private Fields"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Buffer for server messages of the current Execute call; a new one is created at the start of
    ''' each call and handed to result.Information at the end.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ProductSelection_Copy"

#End Region

    ''' <summary>
    ''' True only when exactly one cached item has this id; no match, or two or more matches, both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.
                Where(Function(item) item.CacheItemID = id).
                Count = 1
        End Get
    End Property

    ''' <summary>Create instance of object using default connection properties</summary>
    ''' <param name="appDbCredentials">Database credentials</param>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Any argument left out is passed on as Nothing. NewProductID goes in and comes back out, and
    ''' its value after the call becomes the result's ReturnValue.
    ''' </summary>
    Public Function Execute(Optional ClientID As Integer? = Nothing, Optional EndClientID As Integer? = Nothing, Optional NewProductID As Integer? = Nothing, Optional NewProductName As String = Nothing, Optional ProductID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        ' Never assigned in this method, so Finalise always receives Nothing as the cache id.
        Dim cacheID As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        ' This outer Try has no Catch, so a failure while building parameters reaches the caller,
        ' but the Finally still hides the hourglass.
        Try
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("EndClientID", SqlDbType.Int, ParameterDirection.Input, EndClientID))
            parameters.Add(ParameterHelper.CreateParameter("NewProductID", SqlDbType.Int, ParameterDirection.InputOutput, NewProductID))
            parameters.Add(ParameterHelper.CreateParameter("NewProductName", SqlDbType.VarChar, ParameterDirection.Input, NewProductName))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))

            Dim result = New ProcResult With {
                .ProcName = "usp_ProcessProductSelection_Copy",
                .RootName = "ProductSelection_Copy",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            ' Start time in ticks, passed to Finalise so the result can record elapsed time.
            Dim startDateTime = Date.Now.Ticks
            Try
                _infoMessage = New StringBuilder()
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProductSelection_Copy)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)

                ' Add event handler to receive output from PRINT
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' The handler is attached before this call so PRINT output raised while the
                ' procedure runs is captured.
                cmd.ExecuteNonQuery()

                ' CType of DBNull.Value to Integer? would throw, so a DBNull output is turned into
                ' Nothing first.
                If cmd.Parameters("@NewProductID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = CType(cmd.Parameters("@NewProductID").Value, Integer?)
                End If

                result.Finalise(cacheID, startDateTime)
            Catch ex As SqlException
                ' SqlException is caught before the general Exception because it derives from it,
                ' and the two kinds go to different optional arguments of Finalise.
                result.Finalise(cacheID, startDateTime, , , ex)
            Catch ex As Exception
                result.Finalise(cacheID, startDateTime, , ex)
            Finally
                ' Set in Finally so messages printed before a failure still reach the caller.
                result.Information = _infoMessage
                ' cmd.Connection is Nothing when OpenConn failed before it was assigned, so
                ' removal is skipped in that case.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on failure too, so the caches are emptied even if the procedure stopped
                ' partway.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                cmd.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each server message as its own line; Execute must have created _infoMessage first.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
