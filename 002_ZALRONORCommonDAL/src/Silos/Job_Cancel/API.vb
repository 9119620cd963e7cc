' Runs the usp_ProcessJob_Cancel stored procedure for one job and reports the outcome as a
' ProcResult. Execute builds the JobID InputOutput parameter and opens a new connection from the
' stored credentials. While the command runs, the server's info messages are collected into
' _infoMessage through Proc_InfoMessage. JobID is then read back as the return value. Exceptions
' are recorded on the result through Finalise instead of propagating. On every path the related
' caches are expired before the connection is closed and disposed.
Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers

Namespace Silos.Job_Cancel
    ''' <summary>
    ''' API class for Job_Cancel
    ''' </summary>
    ''' <remarks></remarks>
    Public Class API

#Region "Private Variables"

        ''' <summary>
        ''' Fixed at construction; each Execute call opens its own connection with these values.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ' Object to develop the info message with
        'and pass back to the calling procedure
        Private _infoMessage As StringBuilder

#End Region

#Region "Cache"

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String
        ''' <summary>
        ''' The default property lets callers write api(id). It returns True only when exactly one
        ''' entry has that CacheItemID, so zero matches or two entries with ID 5 both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)()
            CacheName = "Job_Cancel"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Execute"

        ''' <summary>
        ''' Omitting JobID passes Nothing to CreateParameter.
        ''' </summary>
        Public Function Execute(Optional JobID As Integer? = Nothing) As ProcResult

            ''***************************************************************
            '' Create parameters for procedure usp_ProcessJob_Cancel
            Dim paramList As New List(Of SqlParameter)
            ' Stays Nothing and is passed as such to every Finalise call.
            Dim infoItem As String = Nothing

            ' Setup the last activity time - for control of staleness and query cache
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Try ensures HideDALHourGlass runs on every exit once the hourglass may
            ' have been shown.
            Try

                ' InputOutput lets the procedure write JobID back. The later lookup by "@JobID"
                ' depends on the parameter carrying that name.
                paramList.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.InputOutput, JobID))
                ''***************************************************************

                ''***************************************************************
                '' Procedure definition
                Dim procRes As New ProcResult With {
                                                       .ProcName = "usp_ProcessJob_Cancel",
                                                       .RootName = "Job_Cancel",
                                                       .Parameters = paramList,
                                                       .ProcType = ProcType.PROCESS,
                                                       .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                                                   }
                ''***************************************************************
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Declared before the inner Try so that its Finally can close and dispose the
                ' connection even when opening fails.
                Dim dbConn As New Connection

                ''***************************************************************
                '' Create the command object
                Dim storedProc As New SqlCommand
                ' Captured before the connection opens, so the timing given to Finalise includes
                ' connection time.
                Dim startTime As Long = DateTime.Now.Ticks

                Try
                    ' A fresh buffer per call, so Information holds only this run's messages. It
                    ' must exist before the handler is attached.
                    _infoMessage = New StringBuilder

                    ''***************************************************************
                    '' Open the connection and prepare the proc
                    dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    storedProc.Connection = dbConn.Conn
                    storedProc.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure through the DBProcData enum rather
                    ' than set as a fixed value.
                    storedProc.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessJob_Cancel)
                    storedProc.CommandText = procRes.ProcName
                    storedProc.Parameters.AddRange(paramList.ToArray())

                    ''***************************************************************
                    '' Swap events for collecting info messages

                    AddHandler storedProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' If the procedure fails, the SqlException skips the output read below and
                    ' goes straight to the matching Catch.
                    storedProc.ExecuteNonQuery()

                    ' CType cannot convert DBNull to Integer?, so a null output becomes Nothing
                    ' here instead of throwing.
                    If storedProc.Parameters("@JobID").Value Is DBNull.Value Then
                        procRes.ReturnValue = Nothing
                    Else
                        ' For example, an output of 42 becomes a ReturnValue of 42.
                        procRes.ReturnValue = CType(storedProc.Parameters("@JobID").Value, Integer?)
                    End If

                    ''***************************************************************

                    ' Complete the proc result object
                    procRes.Finalise(infoItem, startTime, Nothing, Nothing, Nothing)

                Catch sqlExc As SqlException

                    ' SQL errors are stored on the result rather than thrown, and ReturnValue
                    ' stays unset.
                    procRes.Finalise(infoItem, startTime, Nothing, Nothing, sqlExc)

                Catch generalExc As Exception

                    ' Other exceptions, such as a failure while opening the connection, go in a
                    ' different Finalise slot.
                    procRes.Finalise(infoItem, startTime, Nothing, generalExc, Nothing)

                Finally

                    ' Finally is not reached in the debugger under Try >> Catch >> Throw
                    '  - add a Catch if required for debug purposes

                    ' Add the info messages
                    procRes.Information = _infoMessage

                    ' If OpenConn threw, Connection was never assigned, and RemoveHandler on
                    ' Nothing would throw inside Finally.
                    If storedProc.Connection IsNot Nothing Then
                        RemoveHandler storedProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Expire Cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' Closing happens after cache expiry, on success and on failure alike.
                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                    storedProc.Dispose()
                End Try
                ''***************************************************************

                Return procRes

            Finally
                ' The null-conditional Invoke makes both hourglass calls do nothing when no
                ' handler is assigned.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ' Add the SQL info messages to the _infoMessage buffer
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

            ' Each message goes on its own line, in the order the server sent it.
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace
