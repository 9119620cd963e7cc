' Runs the usp_ProcessJob_MarkAsComplete stored procedure for one job, then clears many other
' data-layer caches so that later reads fetch data again. API.Execute builds an InputOutput JobID
' parameter and opens a connection from the credentials given to the constructor. While the
' procedure runs, server info messages are gathered into a StringBuilder through a handler on the
' connection. Errors are not rethrown: they are passed to ProcResult.Finalise, and the ProcResult
' is returned either way. CacheExpiry.ExpireProcessRelatedCache runs in the Finally block, so the
' caches are cleared whether the procedure succeeded or failed.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.Job_MarkAsComplete
    
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced with a new StringBuilder at the start of each Execute call and handed to
        ''' ProcResult.Information when the call ends, so each result carries only its own messages.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Job_MarkAsComplete"
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this id; no entries or duplicate ids both
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a ProcResult whose ReturnValue is the JobID value the procedure wrote back, or
        ''' Nothing. SQL and other exceptions from the connection and command work are caught and
        ''' recorded through Finalise, so callers must check the ProcResult rather than catch.
        ''' </summary>
        Public Function Execute(
                    Optional ByVal JobID As Integer? = Nothing) As ProcResult

            Dim procResult As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim errorInstance As String = Nothing

            ' The activity time is stamped before any work, so it is updated even when the call
            ' fails.
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' InputOutput lets the procedure overwrite the value passed in; that value is read
                ' back after ExecuteNonQuery.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.InputOutput, JobID))

                procResult = New ProcResult() With {.ProcName = "usp_ProcessJob_MarkAsComplete", .RootName = "Job_MarkAsComplete", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

                ' The outer Finally hides the hourglass again, so it is hidden even if building
                ' the command throws.
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New DAL.Framework.Connection
                Dim cmd As New SqlCommand
                Dim procStartTick = System.DateTime.Now.Ticks
                Try
                    _infoMessage = New StringBuilder
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessJob_MarkAsComplete)

                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Attached before execution so messages raised while the procedure runs reach
                    ' Proc_InfoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' A DBNull output becomes Nothing, so ReturnValue is always either Nothing or
                    ' an Integer.
                    If cmd.Parameters("@JobID").Value Is DBNull.Value Then
                        procResult.ReturnValue = Nothing
                    Else
                        procResult.ReturnValue = CType(cmd.Parameters("@JobID").Value, Integer?)
                    End If

                    procResult.Finalise(errorInstance, procStartTick)

                Catch exSql As SqlException
                    procResult.Finalise(errorInstance, procStartTick, sqlException:=exSql)
                Catch ex As Exception
                    procResult.Finalise(errorInstance, procStartTick, exception:=ex)
                Finally
                    ' Set in Finally, so messages gathered before a failure are still returned
                    ' with the error.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' Detaches the handler so the connection no longer calls into this
                        ' instance.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on success and on failure alike, before the connection is closed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    ' conn always holds an object here because it was created with New, so Dispose
                    ' is reached even without the check above.
                    conn.Dispose()
                    cmd.Dispose()
                End Try

                Return procResult
            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each server message is appended on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
    
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the cached entries of each data-layer object listed below. Because Get in a
        ''' cached API such as Job_SimpleList calls the procedure when it finds no usable entry, the
        ''' next read of any of these areas fetches current data.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear

        End Sub

    End Class
    End Namespace
