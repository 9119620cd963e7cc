Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Job_CalcTotals

    ''' <summary>
    ''' API class for Job_CalcTotals
    ''' </summary>
    ''' <remarks></remarks>
    Public Class API

#Region "Private Variables"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ' Object to develop the info message with
        'and pass back to the calling procedure
        Private _infoMessage As StringBuilder

#End Region

#Region "Cache"

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String
        ''' <summary>
        ''' True only when exactly one cached item has this id; no match and duplicate ids both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)()
            CacheName = "Job_CalcTotals"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Execute"

        ''' <summary>
        ''' Errors from opening the connection or running the procedure are caught and recorded in
        ''' the returned result, not rethrown. Related caches are cleared in Finally even when the
        ''' procedure fails. JobID goes in as InputOutput, and whatever the procedure leaves in it
        ''' comes back as ReturnValue.
        ''' </summary>
        Public Function Execute(Optional JobID As Integer? = Nothing) As ProcResult

            ''***************************************************************
            '' Create parameters for procedure usp_ProcessJob_CalcTotals
            Dim paramList As New List(Of SqlParameter)
            Dim infoItem As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            ' This outer Try makes the hourglass hide on every exit, including a failure before it
            ' was shown.
            Try

                paramList.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.InputOutput, JobID))
                ''***************************************************************

                ''***************************************************************
                '' Procedure definition
                Dim procRes As New ProcResult With {
                                                       .ProcName = "usp_ProcessJob_CalcTotals",
                                                       .RootName = "Job_CalcTotals",
                                                       .Parameters = paramList,
                                                       .ProcType = ProcType.PROCESS,
                                                       .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                                                   }
                ''***************************************************************

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim dbConn As New Connection

                ''***************************************************************
                '' Create the command object
                Dim storedProc As New SqlCommand
                ' Taken before the connection opens, so the start time passed to Finalise covers
                ' the connection open as well as the procedure.
                Dim startTime As Long = DateTime.Now.Ticks

                Try
                    _infoMessage = New StringBuilder

                    ''***************************************************************
                    '' Open the connection and prepare the proc
                    dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    storedProc.Connection = dbConn.Conn
                    storedProc.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the data layer instead of the SqlCommand default of
                    ' 30 seconds.
                    storedProc.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessJob_CalcTotals)
                    storedProc.CommandText = procRes.ProcName
                    storedProc.Parameters.AddRange(paramList.ToArray())

                    ''***************************************************************
                    '' Swap events for collecting info messages

                    ' The buffer is reset at the start of the Try and the handler is attached only
                    ' now, so it holds only messages from this run. Low-severity messages such as
                    ' PRINT arrive here; errors above severity 10 arrive as SqlException instead.
                    AddHandler storedProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    storedProc.ExecuteNonQuery()

                    ' A NULL output must become Nothing here, because converting DBNull to
                    ' Integer? would throw.
                    If storedProc.Parameters("@JobID").Value Is DBNull.Value Then
                        procRes.ReturnValue = Nothing
                    Else
                        procRes.ReturnValue = CType(storedProc.Parameters("@JobID").Value, Integer?)
                    End If

                    ''***************************************************************

                    ' Complete the proc result object
                    procRes.Finalise(infoItem, startTime, Nothing, Nothing, Nothing)

                Catch sqlExc As SqlException

                    ' This Catch must stay before the general one, or SQL errors would be recorded
                    ' as general exceptions.
                    procRes.Finalise(infoItem, startTime, Nothing, Nothing, sqlExc)

                Catch generalExc As Exception

                    procRes.Finalise(infoItem, startTime, Nothing, generalExc, Nothing)

                Finally

                    ' Finally is not reached in the debugger under Try >> Catch >> Throw
                    '  - add a Catch if required for debug purposes

                    ' Add the info messages
                    procRes.Information = _infoMessage

                    ' Connection is still Nothing if OpenConn failed, since it is assigned only
                    ' after the open succeeds.
                    If storedProc.Connection IsNot Nothing Then
                        RemoveHandler storedProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Expire Cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                    storedProc.Dispose()
                End Try
                ''***************************************************************

                Return procRes

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ' Add the SQL info messages to the _infoMessage buffer
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

            ' Messages are appended one per line, in the order they are raised.
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
