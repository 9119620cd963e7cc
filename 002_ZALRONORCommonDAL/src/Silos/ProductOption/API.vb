Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.ProductOption

    Public Class API

        ''' <summary>
        ''' Connection details used by every OpenConn call in Get, Save and Delete; they are set
        ''' once in the constructor and never changed.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared result store for this instance. Get adds each freshly fetched item and purges
        ''' expired ones at the start of every call. BlockingCollection allows concurrent Add and
        ''' TryTake without extra locking.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProductOption"

        Public Overloads ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this id. The id is the tick count
                ' stamped on an item when it was fetched, so zero matches or two matches both give
                ' False.
                Return CacheItemList.[Where](Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns product options filtered by the four arguments. The rows come from a cached
        ''' result that covers the request when one exists; otherwise they are fetched from
        ''' usp_GetProductOption and the fetched item is cached before being narrowed.
        ''' </summary>
        Public Function [Get](Optional ByVal IsActive As Boolean = False,
                       Optional ByVal ProductID As Integer? = Nothing,
                       Optional ByVal ProductOptionID As Integer? = Nothing,
                       Optional ByVal SupplierProductID As Integer? = Nothing) As CacheItem
            ' The request item doubles as the new cache entry if nothing matches. Its MasterData
            ' stays Nothing until it is filled below, and that is the cache-miss test further
            ' down.
            Dim ret As New CacheItem(IsActive,
                                     ProductID,
                                     ProductOptionID,
                                     SupplierProductID)
            Dim connString As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Purge pass. It takes exactly as many items as were present at the start and
                ' re-adds only the unexpired ones. The default backing store is first-in
                ' first-out, so re-added items go to the back and are not visited twice. Exit For
                ' covers another thread emptying the collection meanwhile.
                Dim burnCount As Integer = CacheItemList.Count
                For i As Integer = 1 To burnCount
                    Dim burnItem As CacheItem = Nothing
                    If Not CacheItemList.TryTake(burnItem) Then Exit For
                    If burnItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(burnItem)
                Next
                ' Entries with the latest expiry are tried first, so the most recently fetched
                ' matching result wins.
                For Each item In CacheItemList.OrderByDescending(Function(e) e.ExpiryDateTime)
                    ' A truncated result is reused only for an identical request, because rows
                    ' beyond MaxRows are missing and cannot be recovered by filtering.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso GeneralHelpers.ExactMatch(item.ProductOptionID, ProductOptionID) AndAlso GeneralHelpers.ExactMatch(item.SupplierProductID, SupplierProductID) Then
                            ret = item
                            Exit For
                        End If
                    Else
                        ' For a complete result, an unset cached filter covers any requested
                        ' value. An item fetched with IsActive False holds active and inactive
                        ' rows, and a null ProductID or ProductOptionID holds all of them. For
                        ' example, cached (False, Nothing, Nothing, 5) serves request (True, 7,
                        ' Nothing, 5), and ApplyLinq then narrows the rows.
                        If item.IsActive AndAlso item.IsActive <> IsActive Then
                            Continue For
                        End If
                        If item.ProductID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(item.ProductID, ProductID) = False Then
                            Continue For
                        End If
                        If item.ProductOptionID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(item.ProductOptionID, ProductOptionID) = False Then
                            Continue For
                        End If
                        ' SupplierProductID must match exactly, since it is not among the values
                        ' passed to ApplyLinq for narrowing.
                        If GeneralHelpers.ExactMatch(item.SupplierProductID, SupplierProductID) = False Then
                            Continue For
                        End If
                        ret = item
                        Exit For
                    End If
                Next

                ' Cache miss: the item is configured from the DataLayer settings for this
                ' procedure, then fetched.
                If ret.MasterData Is Nothing Then

                    ' This tick stamp becomes the id that CacheExists looks up.
                    ret.CacheItemID = DateTime.Now.Ticks
                    ret.ProcName = "usp_GetProductOption"
                    ret.RootName = "ProductOption"
                    ret.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductOption)
                    ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductOption)
                    ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductOption)

                    Dim Conn As New Connection()
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter()
                    Dim dt As New DataTable()
                    Dim t1 As Long = DateTime.Now.Ticks
                    ret.Parameters = ret.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlClient.SqlCommand() With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ret.QueryTimeout,
                            .CommandText = ret.ProcName
                        }
                        cmd.Parameters.AddRange(ret.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        Dim rowCount As Integer = dt.Rows.Count
                        ' Example: with MaxRows 500 and 650 rows returned, the first 500 are kept
                        ' and IsMaxRows is set. That limits reuse of this entry to identical
                        ' requests and triggers HandleDALIsMaxRows below.
                        If rowCount > ret.MaxRows Then
                            ret.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ret.MaxRows).CopyToDataTable
                        End If
                        ret.MasterData = dt
                        ' The item is added only after a successful fill, so a failed fetch never
                        ' enters the cache.
                        CacheItemList.Add(ret)
                        ret.Finalise(connString, t1)
                    Catch ex As SqlClient.SqlException
                        ' SqlException and other exceptions go to different Finalise argument
                        ' positions. Neither is rethrown, so the caller learns of a failure only
                        ' through the returned item.
                        ret.Finalise(connString, t1, , , ex)
                    Catch ex As Exception
                        ret.Finalise(connString, t1, , ex)
                    Finally
                        If Conn IsNot Nothing Then Conn.CloseConn()
                        Conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed result is returned as is, with no MasterData to narrow.
                    If ret.Success = False Then Return ret
                End If

                ' This runs for cache hits as well as fresh fetches whenever the result was
                ' truncated.
                If ret.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
                End If
                ' Narrows the possibly wider cached rows to the requested IsActive, ProductID and
                ' ProductOptionID.
                Return ret.ApplyLinq(IsActive, ProductID, ProductOptionID)

            Finally
                ' Runs on every exit, including the early failure return and cache hits where
                ' ShowDALHourGlass was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Inserts or updates a product option through usp_SaveProductOption and returns the saved
        ''' id in ReturnValue. Failures are recorded in the ProcResult rather than thrown to the
        ''' caller.
        ''' </summary>
        Public Function Save(ByVal IsActive As Boolean,
                ByVal ProductID As Integer?,
                          ByVal ProductOptionID As Integer?,
                          ByVal ProductOptionName As String) As ProcResult
            Dim Paras As New List(Of SqlParameter)
            Dim Results As New ProcResult
            Dim connString As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                Paras.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                Paras.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                ' InputOutput: the caller passes the existing id, or Nothing for a new option, and
                ' the procedure writes back the saved id.
                Paras.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.InputOutput, ProductOptionID))
                Paras.Add(ParameterHelper.CreateParameter("ProductOptionName", SqlDbType.VarChar, ParameterDirection.Input, ProductOptionName))

                Results = New ProcResult With {
                    .ProcName = "usp_SaveProductOption",
                    .RootName = "ProductOption",
                    .Parameters = Paras,
                    .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim Conn As New Connection()
                Dim cmd As SqlClient.SqlCommand
                Dim t1 As Long = DateTime.Now.Ticks
                Try
                    Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductOption),
                        .CommandText = Results.ProcName}
                    cmd.Parameters.AddRange(Paras.ToArray)
                    cmd.ExecuteNonQuery()
                    ' A missing output id counts as a failure. The thrown exception is caught by
                    ' the general handler below and recorded through Finalise.
                    If cmd.Parameters("@ProductOptionID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ProductOptionID")
                    End If
                    Results.ReturnValue = DirectCast(cmd.Parameters("@ProductOptionID").Value, Integer?)
                    Results.Finalise(connString, t1)
                Catch ex As SqlClient.SqlException
                    Results.Finalise(connString, t1, , , ex)
                Catch ex As Exception
                    Results.Finalise(connString, t1, , ex)
                Finally
                    ' This sits in Finally, so save-related caches are expired after both
                    ' successful and failed saves, before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                End Try

                Return Results
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one product option through usp_DeleteProductOption. Errors are captured in the
        ''' ProcResult and caches are expired as in Save, but there is no output value to read back.
        ''' </summary>
        Public Function Delete(ByVal ProductOptionID As Integer?) As ProcResult
            Dim Paras As New List(Of SqlParameter)
            Dim Results As New ProcResult
            Dim connString As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                Paras.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))

                Results = New ProcResult With {
                    .ProcName = "usp_DeleteProductOption",
                    .RootName = "ProductOption",
                    .Parameters = Paras,
                    .ProcType = Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim Conn As New Connection()
                Dim cmd As SqlClient.SqlCommand
                Dim t1 As Long = DateTime.Now.Ticks

                Try
                    Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductOption),
                        .CommandText = Results.ProcName
                    }
                    cmd.Parameters.AddRange(Paras.ToArray)
                    cmd.ExecuteNonQuery()
                    Results.Finalise(connString, t1)
                Catch ex As SqlClient.SqlException
                    Results.Finalise(connString, t1, , , ex)
                Catch ex As Exception
                    Results.Finalise(connString, t1, , ex)
                Finally
                    ' Runs whether or not the delete succeeded, so related caches are always
                    ' expired.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                End Try

                Return Results
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
