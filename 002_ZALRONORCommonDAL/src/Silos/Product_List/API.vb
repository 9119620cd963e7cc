' Serves product list queries from an in-memory cache and falls back to the usp_GetProduct_List
' stored procedure. Get first removes expired entries, then looks for a cached entry whose filters
' can answer the request. An entry cut off at the row limit must match every filter exactly, while
' a complete entry can be reused when its own filters are looser. On a miss, Get runs the
' procedure, caps the rows at MaxRows, stores the entry and finalises it. The result is then
' narrowed by ApplyLinq using the requested filters.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers


Namespace Silos.Product_List


Public Class API
    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared across all Get calls on this instance. Entries are added only after MasterData is
    ''' set, so every cached entry carries data.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Product_List"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID; two entries with the same ID report
            ' False. IDs come from DateTime.Now.Ticks when Get creates the entry.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get] _
        (Optional ByVal DBSearchText As String = Nothing _
         , Optional ByVal IsActive As Boolean = False _
         , Optional ByVal IsConsumable As Boolean = False _
         , Optional ByVal IsNotProductSelection As Boolean = False _
         , Optional ByVal IsProductSelection As Boolean = False _
         , Optional ByVal ProductTypeID As Integer? = Nothing _
         , Optional ByVal SupplierID As Integer? = Nothing _
         ) As CacheItem

        Dim cacheEntry As New CacheItem(DBSearchText, IsActive, IsConsumable, IsNotProductSelection, IsProductSelection, ProductTypeID, SupplierID)
        Dim ExceptionMessage As String = Nothing

        ' Updated on every call, whether the result comes from the cache or from the database.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'expire cache
            Dim toExpire = From item In CacheItemList
                           Where Date.Compare(item.ExpiryDateTime, Date.Now) <= 0
            ' The loop takes Count items once each and adds back only the unexpired ones. Because
            ' the collection's default queue order sends re-added items to the back, each original
            ' entry is examined exactly once.
            If toExpire.Any() Then
                For i = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso Date.Compare(taken.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(taken)
                Next
            End If

            ' Entries are tried in order of latest expiry first, so when several could serve the
            ' request, the most recently created one wins.
            For Each item In (From cached In CacheItemList
                              Order By cached.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    ' A truncated entry lacks the rows past MaxRows, so narrowing it further could
                    ' miss data. It is reused only when every filter matches exactly.
                    If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) _
                            AndAlso GeneralHelpers.ExactMatch(item.IsActive, IsActive) _
                            AndAlso GeneralHelpers.ExactMatch(item.IsConsumable, IsConsumable) _
                            AndAlso GeneralHelpers.ExactMatch(item.IsNotProductSelection, IsNotProductSelection) _
                            AndAlso GeneralHelpers.ExactMatch(item.IsProductSelection, IsProductSelection) _
                            AndAlso GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) _
                            AndAlso GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) _
                            Then
                        cacheEntry = item
                        Exit For
                    End If
                Else
                    If item.DBSearchText <> DBSearchText Then Continue For
                    ' An entry without a flag filter holds both flagged and unflagged rows. For
                    ' example, an entry cached with IsActive False can serve an IsActive True
                    ' request, and ApplyLinq then drops the inactive rows. An entry cached with
                    ' IsActive True cannot serve IsActive False. DBSearchText, however, must
                    ' always be equal.
                    If item.IsActive Then If item.IsActive <> IsActive Then Continue For
                    If item.IsConsumable Then If item.IsConsumable <> IsConsumable Then Continue For
                    If item.IsNotProductSelection Then If item.IsNotProductSelection <> IsNotProductSelection Then Continue For
                    If item.IsProductSelection Then If item.IsProductSelection <> IsProductSelection Then Continue For
                    If item.ProductTypeID.HasValue Then If Not GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For
                    ' Rows list each product once, not per supplier, so a supplier is matched exactly.
                    If Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then Continue For
                    cacheEntry = item
                    Exit For
                End If
            Next

            ' MasterData is still Nothing only when no cached entry matched and cacheEntry is the
            ' new one built above.
            If cacheEntry.MasterData Is Nothing Then
                cacheEntry.CacheItemID = DateTime.Now.Ticks
                cacheEntry.ProcName = "usp_GetProduct_List"
                cacheEntry.RootName = "Product_List"
                cacheEntry.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_List)
                cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_List)
                cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_List)
                Dim cn As New DAL.Framework.Connection
                Dim cmd As SqlCommand
                Dim dts As New SqlDataAdapter
                Dim dt As New Data.DataTable
                Dim t = DateTime.Now.Ticks
                cacheEntry.Parameters = cacheEntry.SQLParameters
                Try
                    ' The hourglass is shown only on a cache miss, but it is hidden in the outer
                    ' Finally on every exit.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}
                    cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                    dts.SelectCommand = cmd
                    dt.BeginLoadData()
                    dts.Fill(dt)
                    dt.EndLoadData()
                    Dim d = dt.Rows.Count
                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept
                    ' and the entry is flagged. If MaxRows is Nothing, the comparison yields
                    ' Nothing and no rows are cut.
                    If d > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
                    End If
                    cacheEntry.MasterData = dt
                    'add to the cache list
                    CacheItemList.Add(cacheEntry)
                    cacheEntry.Finalise(ExceptionMessage, t)
                Catch ex As SqlException
                    cacheEntry.Finalise(ExceptionMessage, t, , , ex)
                Catch ex As Exception
                    cacheEntry.Finalise(ExceptionMessage, t, , ex)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    dts.Dispose()
                End Try
                ' A failed entry is returned unfiltered, and the max-rows handler does not run for
                ' it.
                If Not cacheEntry.Success Then Return cacheEntry
            End If
            ' Fires for truncated entries whether they were just loaded or found in the cache.
            If cacheEntry.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
            ' Narrowing runs on every successful path, because a reused entry may hold more rows
            ' than the request asks for.
            Return cacheEntry.ApplyLinq(IsActive, IsConsumable, IsNotProductSelection, IsProductSelection, ProductTypeID, SupplierID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
