' Provides data access for supplier-product records through three stored procedures: a cached
' read, a save and a delete. Get first drops expired entries from the shared CacheItemList. It
' then looks for a cached result that can answer the request, and only when none is found does it
' open a connection, run the read procedure and add the filled item to the list. Save and Delete
' always go to the database and, whether they succeed or fail, call CacheExpiry so later reads do
' not reuse stale cached tables. Each call stamps LastActivityDateTime on RENNONOR, and database
' errors are recorded on the returned result through Finalise instead of being thrown.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.BO
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient

Namespace Silos.SupplierProduct
'--------------------- API ---------------------
Public Class API
    ''' <summary>
    ''' Supplied once at construction; every database call opens a new connection with these values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ' ------============ CACHE HANDLING START ============------
#Region "Cache Handling"
    ''' <summary>
    ''' Per-instance list of cached read results; Get removes expired items from it, searches it and
    ''' appends to it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SupplierProduct"
    ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the id, so a second entry with the same
            ' tick-based id would make this False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region
    ' ------============ CACHE HANDLING END ============------

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "GET"
    ' ------============ GET START ============------
    Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal IsActive As Boolean = Nothing, Optional ByVal IsProductActive As Boolean = Nothing, Optional ByVal ProductID As Integer? = Nothing, Optional ByVal ProductTypeID As Integer? = Nothing, Optional ByVal SupplierID As Integer? = Nothing, Optional ByVal SupplierProductID As Integer? = Nothing) As CacheItem
        ' Starts out unfilled. If no cached entry matches, this same object is filled from the
        ' database and cached, and its MasterData staying Nothing is how a miss is detected below.
        Dim result As New CacheItem(DBSearchText, IsActive, IsProductActive, ProductID, ProductTypeID, SupplierID, SupplierProductID)
        Dim outputValue As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Remove Expired Cached Items
            Dim removed As CacheItem
            ' The loop bound is read once, so each item present at the start is taken and re-added
            ' at most once. For example, with 4 items of which 1 has expired, 4 takes leave 3
            ' re-added; an item whose ExpiryDateTime is not later than now is dropped.
            For n = 1 To CacheItemList.Count
                If CacheItemList.TryTake(removed) AndAlso removed.ExpiryDateTime > Date.Now Then CacheItemList.Add(removed)
            Next
            'Find a match for the Cached Item
            Dim CachedItem As CacheItem
            ' Latest expiry first, so the freshest usable entry wins.
            For Each CachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                'If MaxRows data, must be Exact Match
                If CachedItem.IsMaxRows Then
                    ' A truncated result is incomplete for any other filter set, so it is reused
                    ' only when every filter equals the request exactly.
                    If ExactMatch(CachedItem.DBSearchText, DBSearchText) AndAlso ExactMatch(CachedItem.IsActive, IsActive) AndAlso ExactMatch(CachedItem.IsProductActive, IsProductActive) AndAlso ExactMatch(CachedItem.ProductID, ProductID) AndAlso ExactMatch(CachedItem.ProductTypeID, ProductTypeID) AndAlso ExactMatch(CachedItem.SupplierID, SupplierID) AndAlso ExactMatch(CachedItem.SupplierProductID, SupplierProductID) Then
                        result = CachedItem
                        Exit For
                    End If
                    Continue For
                End If
                ' Otherwise a broader entry may serve a narrower request. The search text must
                ' match, and each filter the entry was built with must equal the request's, while
                ' filters the entry left unset (False or no value) accept anything. For example,
                ' an entry cached with only SupplierID 5 serves a request for SupplierID 5 and
                ' ProductID 12.
                If CachedItem.DBSearchText <> DBSearchText Then Continue For
                If CachedItem.IsActive AndAlso CachedItem.IsActive <> IsActive Then Continue For
                If CachedItem.IsProductActive AndAlso CachedItem.IsProductActive <> IsProductActive Then Continue For
                If CachedItem.ProductID.HasValue AndAlso Not ExactMatch(CachedItem.ProductID, ProductID) Then Continue For
                If CachedItem.ProductTypeID.HasValue AndAlso Not ExactMatch(CachedItem.ProductTypeID, ProductTypeID) Then Continue For
                If CachedItem.SupplierID.HasValue AndAlso Not ExactMatch(CachedItem.SupplierID, SupplierID) Then Continue For
                If CachedItem.SupplierProductID.HasValue AndAlso Not ExactMatch(CachedItem.SupplierProductID, SupplierProductID) Then Continue For
                result = CachedItem
                Exit For
            Next
            'If not already Cached...
            If result.MasterData Is Nothing Then
                ' No entry matched. The id is the current tick count, and the timeout, expiry
                ' minutes and row cap are looked up for this procedure.
                result.CacheItemID = Date.Now.Ticks
                result.ProcName = "usp_GetSupplierProduct"
                result.RootName = "SupplierProduct"
                result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierProduct)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierProduct)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierProduct)
                'Go to the database
                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim DALStart = Date.Now.Ticks
                ' The item builds its SQL parameters from its own filter values; they are kept on
                ' the result as well as sent with the command.
                result.Parameters = result.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlCommand() With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim NumOfRows As Integer = dt.Rows.Count
                    ' If MaxRows has no value, the comparison yields Nothing, which If treats as
                    ' False, so no cap applies. With MaxRows 500 and 620 rows returned, only the
                    ' first 500 are kept and the entry is flagged, so later lookups require an
                    ' exact match.
                    If NumOfRows > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable()
                    End If
                    result.MasterData = dt
                    ' Only reads that got this far are cached; a query that throws leaves the list
                    ' unchanged.
                    CacheItemList.Add(result)
                    result.Finalise(outputValue, DALStart, Nothing, Nothing, Nothing)
                Catch ex As SqlException
                    ' SqlException and other exceptions go to different argument slots of
                    ' Finalise, so the caller receives the error on the result rather than as a
                    ' throw.
                    result.Finalise(outputValue, DALStart, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(outputValue, DALStart, Nothing, ex, Nothing)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try
                'Abort if error
                If Not result.Success Then Return result
            End If
            ' Invoked on cache hits as well as fresh reads, so the handler sees every capped
            ' result.
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            ' Failed reads have already returned above. The result is narrowed by the request's
            ' own filters, which matters when a broader cached entry was reused.
            Return result.ApplyLinq(IsActive, IsProductActive, ProductID, ProductTypeID, SupplierID, SupplierProductID)
        Finally
            ' Runs on every exit from Get, including cache hits where the hourglass was never
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ' ------============ GET END ============------
#End Region

#Region "SAVE"
    ' ------============ SAVE START ============------
    Function Save(ByVal BatchPrice As Decimal?, ByVal BatchSize As Integer?, ByVal IsActive As Boolean, ByVal IsCurrent As Boolean, ByVal ProductCode As String, ByVal ProductID As Integer?, ByVal SupplierID As Integer?, ByVal SupplierProductID As Integer?) As ProcResult
        ' Writes one supplier product through usp_SaveSupplierProduct and returns the id that the
        ' procedure reports back in the SupplierProductID parameter.
        Dim p As New List(Of SqlParameter)
        Dim outputValue As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            p.Add(ParameterHelper.CreateParameter("BatchPrice", SqlDbType.Money, ParameterDirection.Input, BatchPrice))
            p.Add(ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, BatchSize))
            p.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            p.Add(ParameterHelper.CreateParameter("IsCurrent", SqlDbType.Bit, ParameterDirection.Input, IsCurrent))
            p.Add(ParameterHelper.CreateParameter("ProductCode", SqlDbType.VarChar, ParameterDirection.Input, ProductCode))
            p.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            p.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            ' InputOutput: the caller's id goes in, possibly Nothing, and the procedure's id comes
            ' back in the same parameter, which is read after execution.
            p.Add(ParameterHelper.CreateParameter("SupplierProductID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierProductID))
            Dim result As New ProcResult() With {
                .ProcName = "usp_SaveSupplierProduct",
                .RootName = "SupplierProduct",
                .Parameters = p,
                .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.SAVE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }
            ' Shown only after the result object is built; the outer Finally hides it again even
            ' if opening the connection throws.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cn As New Connection
            Dim cmd As SqlCommand
            Dim DALStart = Date.Now.Ticks
            Try
                cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New SqlCommand() With {
                    .Connection = cn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierProduct),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(p.ToArray)
                cmd.ExecuteNonQuery()
                ' A DBNull id is turned into an exception, which the general Catch below records
                ' through Finalise like any other failure.
                If cmd.Parameters("@SupplierProductID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SupplierProductID")
                result.ReturnValue = CType(cmd.Parameters("@SupplierProductID").Value, Integer?)
                result.Finalise(outputValue, DALStart, Nothing, Nothing, Nothing)
            Catch ex As SqlException
                result.Finalise(outputValue, DALStart, Nothing, Nothing, ex)
            Catch ex As Exception
                result.Finalise(outputValue, DALStart, Nothing, ex, Nothing)
            Finally
                ' Runs even when the save failed, so related cached reads are cleared whenever a
                ' write was attempted.
                CacheExpiry.ExpireSaveRelatedCache()
                cn?.CloseConn()
                cn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ' ------============ SAVE END ============------
#End Region

#Region "DELETE"
    ' ------============ DELETE START ============------
    Function Delete(ByVal SupplierProductID As Integer?) As ProcResult
        ' Removes one supplier product by id through usp_DeleteSupplierProduct; unlike Save, no
        ' value is read back.
        Dim p As New List(Of SqlParameter)
        Dim outputValue As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            p.Add(ParameterHelper.CreateParameter("SupplierProductID", SqlDbType.Int, ParameterDirection.Input, SupplierProductID))
            Dim result As New ProcResult() With {
                .ProcName = "usp_DeleteSupplierProduct",
                .RootName = "SupplierProduct",
                .Parameters = p,
                .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.DELETE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cn As New Connection
            Dim cmd As SqlCommand
            Dim DALStart = Date.Now.Ticks
            Try
                cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New SqlCommand() With {
                    .Connection = cn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplierProduct),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(p.ToArray)
                cmd.ExecuteNonQuery()
                result.Finalise(outputValue, DALStart, Nothing, Nothing, Nothing)
            Catch ex As SqlException
                result.Finalise(outputValue, DALStart, Nothing, Nothing, ex)
            Catch ex As Exception
                result.Finalise(outputValue, DALStart, Nothing, ex, Nothing)
            Finally
                ' As with Save, related cache is expired in Finally, whether or not the delete
                ' succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                cn?.CloseConn()
                cn.Dispose()
            End Try
            ' Callers must inspect the result for errors, since failures inside the inner Try are
            ' recorded there and not rethrown.
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ' ------============ DELETE END ============------
#End Region

End Class
'--------------------- API END ---------------------
End Namespace
