' Serves production list item rows from an in-memory cache that is filled by a stored procedure,
' and saves and deletes items through two other procedures. Get drops expired entries, then reuses
' the newest cached result that covers the request. Only on a miss does it run the query, cut the
' result to the configured row limit and store it. Either way the rows are narrowed by ApplyLinq.
' Save and Delete call their procedures directly and then clear the affected caches through
' CacheExpiry, whatever the outcome. Each public method stamps the shared last-activity time and
' hides the hourglass in a Finally, so that runs on every exit path.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.ProductionListItem
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds fetched results with their expiry times; Get prunes expired entries from it on every
    ''' call before searching it.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProductionListItem"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one entry carries the id, so zero entries or a duplicate id both give
    ''' False; ids come from DateTime.Now.Ticks in Get.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional DBSearchText As String = Nothing,
                          Optional JobID As Integer? = Nothing,
                          Optional ProductionListID As Integer? = Nothing,
                          Optional ProductTypeID As Integer? = Nothing) As CacheItem
        ' Starts as an unfilled item carrying the request; a cache hit replaces it, otherwise it
        ' becomes the new entry.
        Dim cacheItemData As New CacheItem(DBSearchText, JobID, ProductionListID, ProductTypeID)
        Dim spName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            '' Remove expired cache items
            For n = 1 To CacheItemList.Count
                Dim result As CacheItem = Nothing
                ' Each pass takes one item and puts it back only if it has not expired. The loop
                ' bound is read once, so after Count passes every entry has been checked and
                ' expired ones are gone. A failed TryTake just wastes that pass.
                If CacheItemList.TryTake(result) AndAlso result.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(result)
            Next

            '' Look for possible cache match
            For Each cacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Newest expiry first, so the most recent matching entry wins. A truncated result
                ' is reused only when all four parameters match exactly, because the rows past the
                ' limit were never stored and filtering it could miss them.
                If cacheItem.IsMaxRows Then
                    '' Maximum rows are cached. Try and replace only for exact match
                    If cacheItem.DBSearchText.ExactMatch(DBSearchText) AndAlso
                       cacheItem.JobID.ExactMatch(JobID) AndAlso
                       cacheItem.ProductionListID.ExactMatch(ProductionListID) AndAlso
                       cacheItem.ProductTypeID.ExactMatch(ProductTypeID) Then
                        '' Match found on maximum rows cached item
                        cacheItemData = cacheItem
                        Exit For
                    End If
                Else
                    ' An untruncated entry needs the same search text, and any ID it was fetched
                    ' without acts as a wildcard. For example, an entry fetched with no JobID and
                    ' ProductionListID 5 serves a request for JobID 3 and ProductionListID 5, and
                    ' ApplyLinq then keeps only the JobID 3 rows.
                    If cacheItem.DBSearchText <> (DBSearchText) Then
                        Continue For
                    End If
                    If cacheItem.JobID.HasValue AndAlso Not cacheItem.JobID.ExactMatch(JobID) Then
                        Continue For
                    End If
                    If cacheItem.ProductionListID.HasValue AndAlso Not cacheItem.ProductionListID.ExactMatch(ProductionListID) Then
                        Continue For
                    End If
                    If cacheItem.ProductTypeID.HasValue AndAlso Not cacheItem.ProductTypeID.ExactMatch(ProductTypeID) Then
                        Continue For
                    End If

                    '' Match found for all non-null provided parameters
                    cacheItemData = cacheItem
                    Exit For
                End If
            Next

            ' Matched entries already hold MasterData, so only a fresh item gets here. Its id
            ' comes from the clock ticks, and its timeout, expiry and row limit are read per
            ' procedure from the data layer settings.
            If cacheItemData.MasterData Is Nothing Then
                cacheItemData.CacheItemID = DateTime.Now.Ticks
                cacheItemData.ProcName = "usp_GetProductionListItem"
                cacheItemData.RootName = "ProductionListItem"
                cacheItemData.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                cacheItemData.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductionListItem)
                cacheItemData.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductionListItem)
                cacheItemData.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductionListItem)

                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                cacheItemData.Parameters = cacheItemData.SQLParameters
                Try
                    ' Shown only on a cache miss, but the outer Finally hides it on every path,
                    ' cache hits included.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemData.QueryTimeout, .CommandText = cacheItemData.ProcName}
                    cmd.Parameters.AddRange(cacheItemData.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    '' If number of rows returned is greater than maximum rows, then strip the extra rows
                    Dim rowCount = dt.Rows.Count
                    ' MaxRows is nullable. With no value the comparison yields Nothing, which If
                    ' treats as False, so nothing is cut. With MaxRows 500 and 650 rows returned,
                    ' the first 500 are kept and the entry is flagged IsMaxRows, which limits its
                    ' later reuse to exact matches.
                    If rowCount > cacheItemData.MaxRows Then
                        cacheItemData.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItemData.MaxRows.Value).CopyToDataTable
                    End If

                    cacheItemData.MasterData = dt
                    ' Added only after the fill succeeds, so any exception before this point
                    ' leaves the cache unchanged.
                    CacheItemList.Add(cacheItemData)
                    cacheItemData.Finalise(spName, startTicks, Nothing, Nothing, Nothing)
                Catch sqlEx As SqlException
                    ' Errors go to Finalise instead of being rethrown, and the Success check below
                    ' returns the item without filtering.
                    cacheItemData.Finalise(spName, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    cacheItemData.Finalise(spName, startTicks, Nothing, ex, Nothing)
                Finally
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try

                If Not cacheItemData.Success Then
                    Return cacheItemData
                End If
            End If

            ' Fires on every read served from a truncated result, whether it was just fetched or
            ' taken from the cache.
            If cacheItemData.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemData)
            ' Search text is not passed to ApplyLinq and only takes part in choosing the entry
            ' above. Assigning the function name sets the return value and still lets the Finally
            ' run.
            [Get] = cacheItemData.ApplyLinq(JobID, ProductionListID, ProductTypeID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' ProductionListItemID is the only InputOutput parameter. Its value after execution becomes
    ''' ReturnValue, and all other arguments are input only.
    ''' </summary>
    Public Function Save(ActualItemQty As Decimal?,
                         ProductID As Integer?,
                         ProductionListID As Integer?,
                         ProductionListItemID As Integer?,
                         ProductOptionID As Integer?,
                         StockLocationID As Integer?) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim spName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ActualItemQty", SqlDbType.Decimal, ParameterDirection.Input, ActualItemQty))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ProductionListID", SqlDbType.Int, ParameterDirection.Input, ProductionListID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ProductionListItemID", SqlDbType.Int, ParameterDirection.InputOutput, ProductionListItemID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

            Dim procResult As New ProcResult With {.ProcName = "usp_SaveProductionListItem", .RootName = "ProductionListItem", .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductionListItem), .CommandText = procResult.ProcName}
                cmd.Parameters.AddRange(sqlParameters.ToArray)
                cmd.ExecuteNonQuery()
                ' A missing output id is turned into an exception, so the catch below finalises
                ' the call as a failure instead of returning DBNull.
                If cmd.Parameters("@ProductionListItemID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProductionListItemID")
                procResult.ReturnValue = cmd.Parameters("@ProductionListItemID").Value
                procResult.Finalise(spName, startTicks, Nothing, Nothing, Nothing)
            Catch sqlEx As SqlException
                procResult.Finalise(spName, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                procResult.Finalise(spName, startTicks, Nothing, ex, Nothing)
            Finally
                ' Runs whether or not the save succeeded, so related caches are emptied even after
                ' a failed write.
                CacheExpiry.ExpireSaveRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()
            End Try
            Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as Save, with one input parameter and no ReturnValue, and expires the
    ''' narrower delete-related set of caches.
    ''' </summary>
    Public Function Delete(ProductionListItemID As Integer?) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim spName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ProductionListItemID", SqlDbType.Int, ParameterDirection.Input, ProductionListItemID))

            Dim procResult As New ProcResult With {.ProcName = "usp_DeleteProductionListItem", .RootName = "ProductionListItem", .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductionListItem), .CommandText = procResult.ProcName}
                cmd.Parameters.AddRange(sqlParameters.ToArray)
                cmd.ExecuteNonQuery()
                procResult.Finalise(spName, startTicks, Nothing, Nothing, Nothing)
            Catch sqlEx As SqlException
                procResult.Finalise(spName, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                procResult.Finalise(spName, startTicks, Nothing, ex, Nothing)
            Finally
                CacheExpiry.ExpireDeleteRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()
            End Try
            Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
