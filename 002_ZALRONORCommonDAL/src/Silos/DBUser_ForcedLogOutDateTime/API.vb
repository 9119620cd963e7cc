' Runs the usp_Permissions_ProcessDBUser_ForcedLogOutDateTime stored procedure and wraps the
' outcome in a ProcResult. Execute builds three parameters and opens a connection with the
' credentials given to the constructor. Server info messages are gathered through
' Proc_InfoMessage, and the result or caught exception is recorded through Finalise. On every path
' it then detaches the handler, expires related caches, closes the connection and hides the
' hourglass.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBUser_ForcedLogOutDateTime

Public Class API

    '************* GENERIC PLUMBING *************
    '********************************************

#Region " Instantiation "

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of every Execute and copied to pr.Information at the end, so it holds
    ''' that call's server messages.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_ForcedLogOutDateTime"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id. No match and duplicate matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Execute "

    ''' <summary>
    ''' Every argument is optional, and an omitted one reaches CreateParameter as Nothing.
    ''' </summary>
    Public Function Execute( _
                            Optional DBUserID As Integer? = Nothing, _
                            Optional LogOutNotes As String = Nothing, _
                            Optional UserRoleID As Integer? = Nothing _
                            ) As ProcResult
        Dim ss As New Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Dim lastKey As String = Nothing

        ' Stamped before any work, so a call that later fails still updates the activity time.
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try

            ss.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", Data.SqlDbType.Int, Data.ParameterDirection.Input, DBUserID))
            ss.Add(Helpers.ParameterHelper.CreateParameter("LogOutNotes", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, LogOutNotes))
            ss.Add(Helpers.ParameterHelper.CreateParameter("UserRoleID", Data.SqlDbType.Int, Data.ParameterDirection.Input, UserRoleID))

            Dim pr As New ProcResult() With {.ProcName = "usp_Permissions_ProcessDBUser_ForcedLogOutDateTime", .RootName = "DBUser_ForcedLogOutDateTime", _
                                             .Parameters = ss, _
                                             .ProcType = Constants.Enums.ProcType.PROCESS, _
                                             .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}
            ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim com As New Data.SqlClient.SqlCommand
            Dim StartTicks = Date.Now.Ticks
            Try
                _infoMessage = New System.Text.StringBuilder
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                com.Connection = conn.Conn
                com.CommandType = Data.CommandType.StoredProcedure
                ' The timeout comes from a per-procedure lookup keyed by its DBProcData entry.
                com.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_ForcedLogOutDateTime)
                com.CommandText = pr.ProcName
                com.Parameters.AddRange(ss.ToArray)

                ' Messages the server sends during ExecuteNonQuery are appended to _infoMessage
                ' through this handler.
                AddHandler com.Connection.InfoMessage, AddressOf Proc_InfoMessage

                com.ExecuteNonQuery()
                ' No rows are read, so lastKey stays Nothing and Finalise gets no data or
                ' exception.
                pr.Finalise(lastKey, StartTicks, Nothing, Nothing, Nothing)
            Catch ex As Data.SqlClient.SqlException
                ' SqlException is caught before the general handler and goes in Finalise's last
                ' slot. Other exceptions go in the slot before it.
                pr.Finalise(lastKey, StartTicks, Nothing, Nothing, ex)
            Catch ex As Exception
                pr.Finalise(lastKey, StartTicks, Nothing, ex, Nothing)
            Finally
                pr.Information = _infoMessage
                ' Checked because this Finally also runs when the failure came before Connection
                ' was assigned.
                If com.Connection IsNot Nothing Then
                    RemoveHandler com.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Caches are expired after failed runs too, before the connection is closed.
                CacheExpiry.ExpireProcessRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return pr
        Finally
            ' Runs on every exit from Execute, pairing with the ShowDALHourGlass call.
            ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
