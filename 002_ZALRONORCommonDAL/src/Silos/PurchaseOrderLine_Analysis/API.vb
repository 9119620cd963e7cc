' Serves purchase order line analysis results from an in-memory cache held by each instance, and
' runs the usp_GetPurchaseOrderLine_Analysis stored procedure when no live entry matches all nine
' filter values. Each Get call first removes expired entries, then scans the remaining ones. On a
' miss it builds an entry from the filters, takes its timeout, expiry and row limit from
' RENNONOR.DataLayer, runs the procedure and stores the filled table. Oversized results are
' truncated and flagged. Only successful queries are cached, so a failed lookup is retried on the
' next call.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine_Analysis
Public Class API

    ''' <summary>
    ''' Supplies the server, database and login for every query; it is set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by all calls on this instance. The pruning loop in Get relies on TryTake removing one
    ''' item and Add putting it back.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrderLine_Analysis"

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' True only when exactly one entry has this ID. IDs come from Date.Now.Ticks, so two entries
    ''' created in the same tick would make this False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional DeliveryFromDate As Date? = Nothing, Optional DeliveryToDate As Date? = Nothing, Optional OrderFromDate As Date? = Nothing, Optional OrderToDate As Date? = Nothing, Optional OrderStatusID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing, Optional PurchaseOrderNo As Integer? = Nothing, Optional SupplierID As Integer? = Nothing) As CacheItem

        ' Starts out as the miss result and is used only if the scan below finds no matching
        ' entry.
        Dim cacheHitData As New CacheItem(DeliveryFromDate, DeliveryToDate, OrderFromDate, OrderToDate, OrderStatusID, ProductID, ProductTypeID, PurchaseOrderNo, SupplierID)

        Dim errString As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            'Remove expired cache items
            For n = 1 To CacheItemList.Count
                Dim removeItem As CacheItem = Nothing
                ' With the default queue ordering, each item is taken once, because the loop bound
                ' is read before anything is removed. Only unexpired items are put back, so three
                ' entries with one past its ExpiryDateTime leave two.
                If CacheItemList.TryTake(removeItem) AndAlso removeItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeItem)
            Next

            'Read from the cache
            For Each hitItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' Both branches apply the same nine ExactMatch comparisons, so a truncated entry
                ' is reused under the same rule as a full one. The scan goes from the latest
                ' expiry to the earliest, so among matching entries the one expiring last wins.
                If hitItem.IsMaxRows Then
                    If ExactMatch(hitItem.DeliveryFromDate, DeliveryFromDate) AndAlso
                        ExactMatch(hitItem.DeliveryToDate, DeliveryToDate) AndAlso
                        ExactMatch(hitItem.OrderFromDate, OrderFromDate) AndAlso
                        ExactMatch(hitItem.OrderToDate, OrderToDate) AndAlso
                        ExactMatch(hitItem.OrderStatusID, OrderStatusID) AndAlso
                        ExactMatch(hitItem.ProductID, ProductID) AndAlso
                        ExactMatch(hitItem.ProductTypeID, ProductTypeID) AndAlso
                        ExactMatch(hitItem.PurchaseOrderNo, PurchaseOrderNo) AndAlso
                        ExactMatch(hitItem.SupplierID, SupplierID) Then
                        cacheHitData = hitItem
                        Exit For
                    End If
                Else
                    If Not ExactMatch(hitItem.DeliveryFromDate, DeliveryFromDate) Then Continue For
                    If Not ExactMatch(hitItem.DeliveryToDate, DeliveryToDate) Then Continue For
                    If Not ExactMatch(hitItem.OrderFromDate, OrderFromDate) Then Continue For
                    If Not ExactMatch(hitItem.OrderToDate, OrderToDate) Then Continue For
                    If Not ExactMatch(hitItem.OrderStatusID, OrderStatusID) Then Continue For
                    If Not ExactMatch(hitItem.ProductID, ProductID) Then Continue For
                    If Not ExactMatch(hitItem.ProductTypeID, ProductTypeID) Then Continue For
                    If Not ExactMatch(hitItem.PurchaseOrderNo, PurchaseOrderNo) Then Continue For
                    If Not ExactMatch(hitItem.SupplierID, SupplierID) Then Continue For
                    cacheHitData = hitItem
                    Exit For
                End If

            Next

            ' Matched entries always carry MasterData, because entries are added only after it is
            ' set, so this branch runs only on a miss.
            If cacheHitData.MasterData Is Nothing Then

                ' This tick value becomes the ID that CacheExists looks for.
                cacheHitData.CacheItemID = Date.Now.Ticks

                cacheHitData.ProcName = "usp_GetPurchaseOrderLine_Analysis"
                cacheHitData.RootName = "PurchaseOrderLine_Analysis"

                cacheHitData.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ' The timeout, expiry minutes and row limit are looked up per procedure, so each
                ' is fixed on the entry when it is created.
                cacheHitData.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Analysis)
                cacheHitData.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Analysis)
                cacheHitData.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Analysis)

                Dim dbConn As New Connection
                Dim DBCmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTimestamp As Long = Date.Now.Ticks

                cacheHitData.Parameters = cacheHitData.SQLParameters

                Try

                    ' The hourglass is shown only on a miss, but the outer Finally hides it on
                    ' every call, including cache hits.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    DBCmd = New SqlCommand With {
                        .Connection = dbConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheHitData.QueryTimeout,
                        .CommandText = cacheHitData.ProcName
                    }

                    DBCmd.Parameters.AddRange(cacheHitData.SQLParameters.ToArray)

                    da.SelectCommand = DBCmd

                    dt.BeginLoadData()

                    da.Fill(dt)

                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count

                    ' With a limit of 500 and 620 rows returned, the entry is flagged and keeps
                    ' the first 500 rows. With a limit of 0, Take yields no rows and
                    ' CopyToDataTable throws, and the general Catch records that exception.
                    If rowCount > cacheHitData.MaxRows Then
                        cacheHitData.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheHitData.MaxRows).CopyToDataTable
                    End If

                    cacheHitData.MasterData = dt


                    ' The entry is cached before Finalise and only after a successful fill; any
                    ' exception skips this line.
                    CacheItemList.Add(cacheHitData)

                    cacheHitData.Finalise(errString, startTimestamp, Nothing, Nothing, Nothing)

                Catch sqlEX As SqlException 'DB Exception handling

                    cacheHitData.Finalise(errString, startTimestamp, Nothing, Nothing, sqlEX)

                Catch ex As Exception

                    cacheHitData.Finalise(errString, startTimestamp, Nothing, ex, Nothing)

                Finally

                    dbConn?.CloseConn()
                    dbConn.Dispose()

                    da.Dispose()

                End Try

                ' A failed entry is returned uncached and skips the max-rows handler.
                If cacheHitData.Success = False Then Return cacheHitData

            End If

            ' Runs for fresh and cached truncated results alike, so the handler fires on every
            ' such call.
            If cacheHitData.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheHitData)

            Return cacheHitData

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


End Class
End Namespace
