' Wraps two stored procedures behind data-layer API classes: one runs a process that generates a
' production list and returns its id, and the other reads a production list listing through an
' in-memory cache. Execute sends the parameters and collects the server's info messages. It then
' clears a fixed set of other API caches through CacheExpiry, whether the call succeeded or
' failed. Get first drops expired cache entries and then looks for an entry it can reuse. It
' queries the database only on a miss, caps the rows, and filters the result with ApplyLinq. Both
' methods record activity time and invoke the shared show/hide hourglass callbacks.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductionList_Generate

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced by a new builder at the start of each Execute call, filled by Proc_InfoMessage
        ''' while the procedure runs, and handed to the result as Information.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' Default property, so callers can write api(id). It returns True only when exactly one
        ''' cached entry has the id, so two entries sharing an id give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of Framework.CacheItem)()
            CacheName = "ProductionList_Generate"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' ProductionListID is sent InputOutput, and the value the procedure leaves in it becomes
        ''' ReturnValue. Errors are not thrown; they are recorded in the returned ProcResult through
        ''' Finalise.
        ''' </summary>
        Public Function Execute(Optional JobID As Integer? = Nothing, Optional ProductionListID As Integer? = Nothing) As ProcResult
            Dim result As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim extraInfo As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            ' This outer Try has only a Finally, so an exception from parameter creation still
            ' propagates, but the hide callback runs anyway, even though the show callback at that
            ' point has not yet been invoked.
            Try
                parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                parameters.Add(ParameterHelper.CreateParameter("ProductionListID", SqlDbType.Int, ParameterDirection.InputOutput, ProductionListID))
                result = New ProcResult With {
                    .ProcName = "usp_ProcessProductionList_Generate",
                    .RootName = "ProductionList_Generate",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection()
                Dim cmd As New SqlCommand()
                ' Taken before the connection is opened, so the elapsed time passed to Finalise
                ' includes the connection open.
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProductionList_Generate)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray())
                    _infoMessage = New StringBuilder()
                    ' Server info messages raised during the call are appended to _infoMessage.
                    ' The handler is removed in the Finally block so it is not left attached to
                    ' the connection.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    ' A database NULL in the output parameter gives a ReturnValue of Nothing
                    ' rather than a DBNull object.
                    If cmd.Parameters("@ProductionListID").Value Is DBNull.Value Then
                        result.ReturnValue = Nothing
                    Else
                        result.ReturnValue = DirectCast(cmd.Parameters("@ProductionListID").Value, Integer?)
                    End If
                    ' Finalise takes a general exception in its fourth argument and a SqlException
                    ' in its fifth. The three calls here differ only in which one is filled.
                    result.Finalise(extraInfo, startTicks, Nothing, Nothing, Nothing)
                Catch sqlEx As SqlException
                    result.Finalise(extraInfo, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    result.Finalise(extraInfo, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Set in the Finally block, so any messages gathered before a failure are
                    ' still returned.
                    result.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs on every call, including failed ones, so dependent readers re-query
                    ' after any attempt to generate.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class

    ''' <summary>
    ''' Clears the cached entries of twenty data-layer APIs that this process can change, including
    ''' ProductionList_List, so the next Get there goes back to the database.
    ''' </summary>
    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        End Sub
    End Class

End Namespace

Namespace Silos.ProductionList_List

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)()
            CacheName = "ProductionList_List"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' IsUnconfirmed is a plain Boolean that defaults to False, unlike the other filters, which
        ''' can be Nothing.
        ''' </summary>
        Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional ClientID As Integer? = Nothing, Optional IsUnconfirmed As Boolean = False, Optional JobID As Integer? = Nothing, Optional ProductionListTypeID As Integer? = Nothing) As CacheItem
            ' Holds the request's filters. If no cached entry matches, its MasterData stays
            ' Nothing, which is what triggers the database fetch below.
            Dim cacheEntry As New CacheItem(DateFrom, DateTo, ClientID, IsUnconfirmed, JobID, ProductionListTypeID)
            Dim extraInfo As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                Dim expired As CacheItem = Nothing
                ' Sweeps out expired entries by taking each item once and re-adding only those
                ' whose expiry is still in the future. The loop runs for the starting count, so
                ' re-added items are not taken again. Example: with 3 entries and one expired,
                ' there are 3 takes and 2 re-adds, leaving 2.
                For pending As Integer = CacheItemList.Count To 1 Step -1
                    If Not CacheItemList.TryTake(expired) Then Exit For
                    If DateTime.Compare(expired.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(expired)
                Next

                Dim existing As CacheItem
                ' Entries with the latest expiry are checked first, so the most recently fetched
                ' match wins.
                For Each existing In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated entry is reused only when all six filters match exactly, because
                    ' its capped data may lack rows that a different filter would need.
                    If existing.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(existing.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(existing.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(existing.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(existing.IsUnconfirmed, New Boolean?(IsUnconfirmed)) AndAlso GeneralHelpers.ExactMatch(existing.JobID, JobID) AndAlso GeneralHelpers.ExactMatch(existing.ProductionListTypeID, ProductionListTypeID) Then
                            cacheEntry = existing
                            Exit For
                        End If
                    Else
                        ' For complete entries, DateFrom and DateTo must match exactly, since
                        ' ApplyLinq does not filter on dates.
                        If Not GeneralHelpers.ExactMatch(existing.DateFrom, DateFrom) Then Continue For
                        If Not GeneralHelpers.ExactMatch(existing.DateTo, DateTo) Then Continue For
                        ' An entry fetched without a ClientID can serve any requested ClientID,
                        ' because ApplyLinq narrows it afterwards. Example: cached Nothing with
                        ' requested 5 reuses the entry, while cached 5 with requested 7 skips it.
                        ' JobID and ProductionListTypeID follow the same rule.
                        If existing.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(existing.ClientID, ClientID) Then Continue For
                        ' An entry fetched as unconfirmed serves only unconfirmed requests, while
                        ' one fetched with False can serve either.
                        If existing.IsUnconfirmed AndAlso Not (existing.IsUnconfirmed = IsUnconfirmed) Then Continue For
                        If existing.JobID.HasValue AndAlso Not GeneralHelpers.ExactMatch(existing.JobID, JobID) Then Continue For
                        If existing.ProductionListTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(existing.ProductionListTypeID, ProductionListTypeID) Then Continue For
                        cacheEntry = existing
                        Exit For
                    End If
                Next

                If cacheEntry.MasterData Is Nothing Then
                    ' The current tick count becomes the entry id that CacheExists looks up.
                    cacheEntry.CacheItemID = DateTime.Now.Ticks
                    cacheEntry.ProcName = "usp_GetProductionList_List"
                    cacheEntry.RootName = "ProductionList_List"
                    cacheEntry.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductionList_List)
                    cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductionList_List)
                    cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductionList_List)
                    Dim conn As New Connection()
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter()
                    Dim table As New DataTable()
                    Dim startTicks As Long = DateTime.Now.Ticks
                    cacheEntry.Parameters = cacheEntry.SQLParameters
                    Try
                        ' Shown only on a cache miss, but the outer Finally hides the hourglass on
                        ' every call.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheEntry.QueryTimeout,
                            .CommandText = cacheEntry.ProcName
                        }
                        cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray())
                        adapter.SelectCommand = cmd
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        Dim rowCount As Integer = table.Rows.Count
                        ' If MaxRows is Nothing, the comparison yields Nothing, the If treats that
                        ' as False, and no cap applies. Example: with MaxRows 500 and 650 rows,
                        ' the first 500 are kept and IsMaxRows is set.
                        If rowCount > cacheEntry.MaxRows Then
                            cacheEntry.IsMaxRows = True
                            table = table.AsEnumerable().Take(cacheEntry.MaxRows.Value).CopyToDataTable()
                        End If
                        cacheEntry.MasterData = table
                        ' Reached only when the fetch succeeds, so failed queries are never
                        ' cached.
                        CacheItemList.Add(cacheEntry)
                        cacheEntry.Finalise(extraInfo, startTicks, Nothing, Nothing, Nothing)
                    Catch sqlEx As SqlException
                        cacheEntry.Finalise(extraInfo, startTicks, Nothing, Nothing, sqlEx)
                    Catch ex As Exception
                        cacheEntry.Finalise(extraInfo, startTicks, Nothing, ex, Nothing)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' On failure the entry is returned with its error details, and it is neither
                    ' cached nor filtered.
                    If Not cacheEntry.Success Then
                        Return cacheEntry
                    End If
                End If
                ' Runs on cache hits too, so callers are told about truncation whenever a capped
                ' entry is served.
                If cacheEntry.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
                ' Narrows the cached rows to the request's non-date filters, so an entry fetched
                ' more broadly still returns only what was asked for.
                Return cacheEntry.ApplyLinq(ClientID, IsUnconfirmed, JobID, ProductionListTypeID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    Public Class CacheExpiry
    End Class

End Namespace

Namespace Silos.ProductionList_GenerateReturnToStock

    ''' <summary>
    ''' Clears the same twenty API caches as the ProductionList_Generate version, so readers
    ''' re-query after a return-to-stock generation.
    ''' </summary>
    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        End Sub
    End Class

End Namespace
