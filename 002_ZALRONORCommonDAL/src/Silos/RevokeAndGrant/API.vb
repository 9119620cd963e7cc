' Runs usp_Permissions_ProcessRevokeAndGrant with no parameters and returns a ProcResult that also
' carries the informational messages SQL Server sent during the run. Execute resets the
' _infoMessage buffer and hooks Proc_InfoMessage to the connection's InfoMessage event before
' executing. In Finally it copies the buffer into Information and unhooks the handler. The buffer
' is an instance field, so the messages belong to the latest Execute on this object.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports System.Text

Namespace Silos.RevokeAndGrant

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Filled by Proc_InfoMessage and recreated at 463 at the start of each run.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RevokeAndGrant"

    Public Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult
        Dim lp_Params As New List(Of SqlParameter)
        Dim errorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            Dim lp_ProcResult As New ProcResult With _
            {
              .ProcName = "usp_Permissions_ProcessRevokeAndGrant",
              .RootName = "RevokeAndGrant",
              .Parameters = lp_Params,
              .ProcType = Enums.ProcType.PROCESS,
              .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim lp_Conn As New Connection
            Dim lp_Comm As New SqlCommand
            Dim lp_startTime As Long = DateTime.Now.Ticks

            Try
                _infoMessage = New StringBuilder
                lp_Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                lp_Comm.Connection = lp_Conn.Conn
                lp_Comm.CommandType = CommandType.StoredProcedure
                lp_Comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessRevokeAndGrant)
                lp_Comm.CommandText = lp_ProcResult.ProcName
                lp_Comm.Parameters.AddRange(lp_Params.ToArray)

                ' Attached before ExecuteNonQuery so messages raised while the procedure runs are
                ' captured.
                AddHandler lp_Comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                lp_Comm.ExecuteNonQuery()

                lp_ProcResult.Finalise(errorMessage, lp_startTime)
            Catch ex_SQL As SqlException
                'Handle SQLException
                lp_ProcResult.Finalise(errorMessage, lp_startTime, Nothing, Nothing, ex_SQL)
            Catch ex As Exception
                lp_ProcResult.Finalise(errorMessage, lp_startTime, Nothing, ex)
            Finally
                ' Set in Finally so messages collected before a failure still reach the caller.
                lp_ProcResult.Information = _infoMessage
                If lp_Comm.Connection IsNot Nothing Then
                    RemoveHandler lp_Comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Called whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If lp_Conn IsNot Nothing Then lp_Conn.CloseConn()
                lp_Conn.Dispose()
                lp_Comm.Dispose()
            End Try

            Return lp_ProcResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each message on its own line, in the order it arrives.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

End Namespace
