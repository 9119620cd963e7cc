' Serves purchase-order-line searches from an in-process cache and queries the database only when
' no cached result can answer the request. Get drops expired entries, then scans the rest, latest
' expiry first, for one whose filters cover the request. On a miss it runs
' usp_GetPurchaseOrderLine_Search, caps the rows at the configured maximum and stores the item. A
' successful item is then narrowed through its ApplyLinq call before being returned, and the
' hourglass-hide callback runs on every exit.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.ComponentModel

Namespace Silos.PurchaseOrderLine_Search

    Public Class API

        ''' <summary>
        ''' Supplies the server, database, user name and password for each connection Get opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds the cached results for this instance; Get removes expired entries and adds new
        ''' ones.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrderLine_Search"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; no match and duplicate IDs both give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](
                Optional ByVal DBSearchText As String = Nothing,
                Optional ByVal PurchaseOrderID As Integer? = Nothing,
                Optional ByVal PurchaseOrderLineID As Integer? = Nothing,
                Optional ByVal SupplierID As Integer? = Nothing
                ) As CacheItem

            Dim item As New CacheItem(DBSearchText, PurchaseOrderID, PurchaseOrderLineID, SupplierID)
            Dim rootName As String = Nothing

            ' Stamped on every call, hit or miss, before any cache work.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                Dim result As CacheItem

                'Flush expired cached data
                For n = 1 To CacheItemList.Count
                    ' Takes each entry once and re-adds it only if its expiry is still in the
                    ' future; the loop bound is read once at the start, so re-added entries are
                    ' not taken again.
                    If CacheItemList.TryTake(result) AndAlso result.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(result)
                Next


                ' Latest expiry first, so the freshest matching entry wins.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(ordered) ordered.ExpiryDateTime)

                    ' A truncated entry holds only part of its result, so it is reused only when
                    ' all four filters match exactly.
                    If cachedItem.IsMaxRows Then
                        If _
                            GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso _
                            GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID) AndAlso _
                            GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderLineID, PurchaseOrderLineID) AndAlso _
                            GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID) _
                        Then
                            item = cachedItem
                            Exit For
                        End If
                    ElseIf cachedItem.DBSearchText = DBSearchText AndAlso _
                            (If(cachedItem.PurchaseOrderID Is Nothing, True, _
                                GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID))) AndAlso _
                            GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderLineID, PurchaseOrderLineID) AndAlso _
                            (If(cachedItem.SupplierID Is Nothing, True, _
                                GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID))) _
                            Then
                        ' A complete entry may serve a narrower request: DBSearchText and
                        ' PurchaseOrderLineID must match, but a cached PurchaseOrderID or
                        ' SupplierID of Nothing accepts any requested value. For example, an entry
                        ' cached with SupplierID Nothing is reused for a request with SupplierID
                        ' 7.
                        item = cachedItem
                        Exit For
                    End If

                Next

                ' MasterData is Nothing only when the loop found no match, because entries are
                ' added to the cache only after their MasterData is set.
                If item.MasterData Is Nothing Then

                    ' The current tick count becomes the cache ID that CacheExists looks up.
                    item.CacheItemID = DateTime.Now.Ticks
                    item.ProcName = "usp_GetPurchaseOrderLine_Search"
                    item.RootName = "PurchaseOrderLine_Search"

                    ' Set perforance logging and timeout values
                    item.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Search)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Search)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Search)

                    Dim conn = New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter()
                    Dim masterData As New DataTable
                    ' Passed to Finalise on every path, whether the query succeeds or fails.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    item.Parameters = item.SQLParameters ' Required for UNIT tests

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlCommand With { _
                                    .Connection = conn.Conn, _
                                    .CommandType = CommandType.StoredProcedure, _
                                    .CommandTimeout = item.QueryTimeout, _
                                    .CommandText = item.ProcName _
                                }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray())
                        adapter.SelectCommand = cmd
                        masterData.BeginLoadData()

                        adapter.Fill(masterData)
                        masterData.EndLoadData()

                        Dim rowCount As Integer = masterData.Rows.Count
                        ' Keeps only the first MaxRows rows and flags the item; for example,
                        ' MaxRows 500 with 730 returned rows stores 500 rows with IsMaxRows True,
                        ' which limits later reuse to exact matches.
                        If rowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            masterData = masterData.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
                        End If

                        item.MasterData = masterData

                        ' Reached only when filling succeeded, so failed queries are never cached.
                        CacheItemList.Add(item)
                        item.Finalise(rootName, startTicks)
                    Catch ex As SqlException
                        ' SqlException and other exceptions go to different optional parameters of
                        ' Finalise.
                        item.Finalise(rootName, startTicks, , , ex)
                    Catch ex As Exception
                        item.Finalise(rootName, startTicks, , ex)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed item is returned as is, skipping max-rows handling and ApplyLinq.
                    If Not item.Success Then
                        Return item
                    End If

                End If

                ' Raised for truncated results on both cache hits and fresh queries.
                If item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                ' Only the request's PurchaseOrderID and SupplierID are passed on, the two filters
                ' a complete cached entry may leave as Nothing.
                Return item.ApplyLinq(PurchaseOrderID, SupplierID)

            Finally
                ' Runs on every exit, including the early return for a failed query.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
