' Returns the recipient list for a purchase order, serving it from an in-memory cache when a live
' entry exists and otherwise loading it from usp_GetPurchaseOrder_RecipientList. Get first purges
' expired CacheItems, then scans the survivors, latest expiry first, for one whose PurchaseOrderID
' matches. Only when none matches does it configure the fresh item, fill a DataTable, cap it at
' MaxRows and add it to CacheItemList. Cached and fresh results both pass through the max-rows
' callback, while a failed load returns at once without it.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Attributes
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data

Namespace Silos.PurchaseOrder_RecipientList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one item carries the id; no match and duplicate matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Each instance starts with an empty cache, and nothing is loaded until Get is called.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "PurchaseOrder_RecipientList"
        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Purpose: To process PurchaseOrder_RecipientList
    ''' </summary>
    ''' <param name="PurchaseOrderID">To process a specified PurchaseOrder_RecipientList record</param>
    Public Function [Get](ByVal Optional PurchaseOrderID As Integer? = Nothing) As CacheItem

        ' Starts as an unloaded item keyed by the requested ID. MasterData being Nothing is the
        ' signal used below to decide whether the database is needed.
        Dim result As New CacheItem(PurchaseOrderID)
        Dim msgError As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            '************************************************************************************************************
            '* Remove any expired data from the cache
            '************************************************************************************************************
            For n = 1 To CacheItemList.Count
                Dim cacheItem As CacheItem = Nothing
                ' Count is read once when the loop starts. Each pass takes one item and re-adds it
                ' only if it has not expired, so with the collection's default queue order every
                ' item present at the start is checked once. Example: with three items of which
                ' one has expired, three passes leave two.
                If CacheItemList.TryTake(cacheItem) AndAlso cacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(cacheItem)
            Next

            '************************************************************************************************************
            '* Return the most current record
            '************************************************************************************************************
            For Each cacheItem As CacheItem In (From item In CacheItemList
                                                Order By item.ExpiryDateTime Descending)
                ' Both branches match on PurchaseOrderID alone. Because the scan runs by
                ' ExpiryDateTime descending, the first match is the entry that expires last.
                If cacheItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cacheItem.PurchaseOrderID, PurchaseOrderID) Then
                        ' The cached object itself is returned, not a copy, so a caller's changes
                        ' to it show in the cache.
                        result = cacheItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(cacheItem.PurchaseOrderID, PurchaseOrderID) Then
                        result = cacheItem
                        Exit For
                    End If
                End If
            Next

            '************************************************************************************************************
            '* Result was not in the cache so query the database
            '************************************************************************************************************
            If result.MasterData Is Nothing Then

                ' The tick count becomes the id that CacheExists looks up.
                result.CacheItemID = Date.Now.Ticks
                result.ProcName = "usp_GetPurchaseOrder_RecipientList"
                result.RootName = "PurchaseOrder_RecipientList"
                result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_RecipientList)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_RecipientList)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_RecipientList)
                '--- Open Database Connection ---
                Dim objDBSave As New Connection
                Dim sqlComm As SqlCommand
                Dim adp As New SqlDataAdapter
                Dim SQLTable As New DataTable
                Dim startTime As Long = Date.Now.Ticks
                ' SQLParameters builds a new list on every read, so the list stored here and the
                ' one added to the command are separate lists.
                result.Parameters = result.SQLParameters

                Try

                    ' Shown only on the database path, while the hide in the outer Finally runs on
                    ' every call, cache hits included.
                    If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()
                    objDBSave.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    '--- Create Query String ---
                    '--- Execute Query ---
                    sqlComm = New SqlCommand With {.Connection = objDBSave.Conn, _
                                            .CommandType = CommandType.StoredProcedure, _
                                            .CommandTimeout = result.QueryTimeout, _
                                            .CommandText = result.ProcName}
                    sqlComm.Parameters.AddRange(result.SQLParameters.ToArray)

                    adp.SelectCommand = sqlComm
                    ' BeginLoadData turns off notifications, index upkeep and constraints while
                    ' Fill loads rows, and EndLoadData restores them.
                    SQLTable.BeginLoadData()
                    adp.Fill(SQLTable)
                    SQLTable.EndLoadData()

                    ' Example: with MaxRows 500 and 650 rows fetched, IsMaxRows is set and the
                    ' first 500 rows in fetch order are kept. With 500 rows or fewer, the table is
                    ' kept whole.
                    If (SQLTable.Rows.Count > result.MaxRows) Then

                        result.IsMaxRows = True
                        SQLTable = (From row In SQLTable
                                    Take result.MaxRows).CopyToDataTable

                    End If

                    result.MasterData = SQLTable
                    ' Added before Finalise, so the item is cached as soon as the table is loaded.
                    ' A failure during the fill or copy skips this line, and nothing is cached.
                    CacheItemList.Add(result)
                    result.Finalise(msgError, startTime)

                Catch ex As SqlException

                    result.Finalise(msgError, startTime, , , ex)

                Catch ex As Exception

                    result.Finalise(msgError, startTime, , ex)

                Finally

                    If objDBSave IsNot Nothing Then objDBSave.CloseConn()
                    objDBSave.Dispose()
                    adp.Dispose()

                End Try

                ' A failed load returns here and skips the max-rows callback.
                If Not result.Success Then

                    Return result

                End If

            End If

            ' Reached for both cache hits and fresh loads, so a truncated cached result fires the
            ' callback again on each Get.
            If result.IsMaxRows Then

                If RENNONOR.HandleDALIsMaxRows IsNot Nothing Then

                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                End If

            End If

            Return result

        Finally

            ' Runs on every exit, including cache hits where no show call was made.
            If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()

        End Try

    End Function

End Class
End Namespace
