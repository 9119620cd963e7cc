' Runs the usp_ProcessAddress_DeleteOrphans stored procedure with the credentials given at
' construction and reports the outcome as a ProcResult. Execute opens a connection and collects
' any server info messages into _infoMessage through Proc_InfoMessage. Whether the call succeeded
' or threw, it then attaches those messages to the result, clears the related caches and closes
' the connection. CacheItemList and the CacheExists indexer hold this silo's cache entries.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos.Address_DeleteOrphans
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.Address_DeleteOrphans
Public Class API

#Region "Private Variables"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

#End Region

#Region "Properties"

    Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Address_DeleteOrphans"

#End Region

#Region "Indexers"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns True only when exactly one entry has the id. No match gives False, and so do
            ' duplicates: two entries with id 7 give Count 2 and therefore False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Process Method"

    Public Function Execute() As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim vResult As ProcResult
        Dim vError As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            vResult = New ProcResult With {
                .ProcName = "usp_ProcessAddress_DeleteOrphans",
                .RootName = "Address_DeleteOrphans",
                .Parameters = params,
                .ProcType = Enums.ProcType.PROCESS,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' Execute Process logic 
            Dim conn As New Framework.Connection
            Dim cmd As New SqlCommand
            ' The start time is taken before the connection opens, so the span given to Finalise
            ' includes opening it.
            Dim start As Long = DateTime.Now.Ticks
            Try
                _infoMessage = New StringBuilder
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAddress_DeleteOrphans)
                cmd.CommandText = vResult.ProcName
                cmd.Parameters.AddRange(params.ToArray)
                ' Info messages from the server, such as PRINT output, arrive through this handler
                ' while the procedure runs.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                vResult.Finalise(vError, start, Nothing, Nothing, Nothing)
            Catch sqlex As SqlException
                ' Failures are recorded in the result instead of being rethrown. The exception
                ' type decides which Finalise argument carries it.
                vResult.Finalise(vError, start, Nothing, Nothing, sqlex)
            Catch ex As Exception
                vResult.Finalise(vError, start, Nothing, ex, Nothing)
            Finally
                vResult.Information = _infoMessage
                ' cmd.Connection is still Nothing if OpenConn threw, so this check prevents a
                ' second exception inside Finally.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()  ' If a process make a cache set obsolete by calling related CacheExpiry functions
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                cmd.Dispose()
            End Try
            Return vResult
        Finally
            ' Paired with the ShowDALHourGlass call, so the indicator is hidden even if an
            ' exception escapes.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
