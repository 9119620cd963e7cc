' Serves product rows through an in-memory cache, and runs the product save and delete stored
' procedures against the database named by the credentials given to the constructor. Get first
' sweeps expired items out of CacheItemList. It then reuses the latest-expiring item whose
' ProductID matches, and only when none matches does it call usp_GetProduct, cap the rows at
' MaxRows and add the new item to the list. Save and Delete each open their own connection, run
' one procedure, report through a ProcResult and then call a CacheExpiry routine in a Finally
' block. Get, Save and Delete each stamp LastActivityDateTime and end by invoking the
' hide-hourglass callback.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers

Namespace Silos.Product
Public Class API
    ''' <summary>
    ''' The server, database, user name and password held here are passed to every OpenConn call in
    ''' this class.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' The expiry sweep in Get takes items out and re-adds them, so an item stays in this list only
    ''' while its ExpiryDateTime is later than Now.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Product"
    ''' <summary>
    ''' Indexer to CacheExists function 
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' The test is Count = 1, so an id carried by two items reads as not existing; ids come
            ' from Now.Ticks in Get.
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional ProductID As Integer? = Nothing) As CacheItem
        ' Starts as a new item for the requested ProductID; it is replaced by a cached item on a
        ' match, otherwise filled from the database below.
        Dim results As New CacheItem(ProductID)
        Dim exceptionMessage As String = Nothing
        ' Stamped before any cache or database work, so a cache hit also counts as activity.
        RENNONOR.LastActivityDateTime = Now
        Try
            '---- remove any cacheItems that have passed their expiry date ------
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, and a default BlockingCollection is backed by a
                ' FIFO queue, so each item present at the start is taken once and re-added at the
                ' tail only if not yet expired; with 3 items where the second has expired, 3 takes
                ' and 2 adds leave 2 items.
                Dim cacheItem As CacheItem = Nothing
                If CacheItemList.TryTake(cacheItem) AndAlso cacheItem.ExpiryDateTime > Now Then CacheItemList.Add(cacheItem)
            Next

            '----- Find the best match -------
            For Each cacheItem As CacheItem In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)
                ' Items are visited latest-expiry first, so of two items for the same ProductID
                ' the one with the longer remaining life wins; both branches accept an item on an
                ' ExactMatch of ProductID whether or not its rows were capped.
                If cacheItem.IsMaxRows Then
                    If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.ProductID, ProductID) Then
                        results = cacheItem
                        Exit For
                    End If
                ElseIf ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.ProductID, ProductID) Then

                    results = cacheItem
                    Exit For
                End If
            Next

            ' Items are added to the cache only after their MasterData is set, so a matched item
            ' skips this block and only a miss reaches the database.
            If results.MasterData Is Nothing Then
                ' Ticks are 100-nanosecond units and give the item the id that the CacheExists
                ' indexer looks up.
                results.CacheItemID = Now.Ticks
                results.ProcName = "usp_GetProduct"
                results.RootName = "Product"
                results.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                results.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct)

                ' Expiry minutes and the row cap are looked up per procedure; MaxRows is applied
                ' after the fill to trim the table.
                results.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct)
                results.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct)
                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim tableData As Data.DataTable = New Data.DataTable
                Dim startTicks As Long = Now.Ticks

                results.Parameters = results.SQLParameters

                Try
                    ' The show callback is invoked only on this database path, while the outer
                    ' Finally hides it on every exit, cache hits included.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    '------ If no master data is available or MasterData is incomplete ------

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn,
                                                           .CommandType = Data.CommandType.StoredProcedure,
                                                           .CommandTimeout = results.QueryTimeout,
                                                           .CommandText = results.ProcName}
                    cmd.Parameters.AddRange(results.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    tableData.BeginLoadData()
                    adapter.Fill(tableData)
                    tableData.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
                    ' first 500 rows are kept; if MaxRows is 0 and any row comes back, Take yields
                    ' nothing and CopyToDataTable throws, which the general Catch reports.
                    If tableData.Rows.Count > results.MaxRows Then
                        results.IsMaxRows = True
                        tableData = (From dataRow As System.Data.DataRow In tableData Take results.MaxRows).CopyToDataTable
                    End If

                    results.MasterData = tableData
                    ' Only a fill that got this far is cached, so loads that threw are never added
                    ' to the list.
                    Me.CacheItemList.Add(results)

                    results.Finalise(exceptionMessage, startTicks, Nothing, Nothing, Nothing)

                Catch sx As Data.SqlClient.SqlException
                    ' Database errors and other errors go to different Finalise arguments; neither
                    ' is rethrown, so the caller learns of them only through results.
                    results.Finalise(exceptionMessage, startTicks, Nothing, Nothing, sx)

                Catch ex As Exception
                    results.Finalise(exceptionMessage, startTicks, Nothing, ex, Nothing)

                Finally
                    ' Cleanup runs on success and failure alike, and the adapter is disposed with
                    ' the connection.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns here, before the max-rows handler below can run.
                If Not results.Success Then
                    Return results
                End If
            End If

            ' Reached for both cache hits and fresh loads, so a capped item raises the max-rows
            ' callback each time it is served.
            If results.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(results)

            End If

            Return results
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try
    End Function
    ''' <summary>
    ''' Writes one product through usp_SaveProduct; ProductID is sent InputOutput so that the id the
    ''' procedure writes back becomes ReturnValue.
    ''' </summary>
    Public Function Save(ByVal ClientID As System.Nullable(Of Int32), ByVal DefaultStockLocationID As System.Nullable(Of Int32), ByVal EndClientID As System.Nullable(Of Int32), ByVal IsActive As Boolean, ByVal IsConsumable As Boolean, ByVal Notes As String, ByVal ProductID As System.Nullable(Of Int32), ByVal ProductName As String, ByVal ProductTypeID As System.Nullable(Of Int32), ByVal TargetQty As System.Nullable(Of Decimal)) As DAL.Framework.ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim exceptionMessage As String = Nothing
        RENNONOR.LastActivityDateTime = Now
        Try
            params.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(Helpers.ParameterHelper.CreateParameter("DefaultStockLocationID", SqlDbType.Int, ParameterDirection.Input, DefaultStockLocationID))
            params.Add(Helpers.ParameterHelper.CreateParameter("EndClientID", SqlDbType.Int, ParameterDirection.Input, EndClientID))
            params.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            params.Add(Helpers.ParameterHelper.CreateParameter("IsConsumable", SqlDbType.Bit, ParameterDirection.Input, IsConsumable))
            params.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            params.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
            params.Add(Helpers.ParameterHelper.CreateParameter("ProductName", SqlDbType.VarChar, ParameterDirection.Input, ProductName))
            params.Add(Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
            params.Add(Helpers.ParameterHelper.CreateParameter("TargetQty", SqlDbType.Decimal, ParameterDirection.Input, TargetQty))
            Dim results As New DAL.Framework.ProcResult With {.ProcName = "usp_SaveProduct", .RootName = "Product", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New DAL.Framework.Connection
            Dim cmd As Data.SqlClient.SqlCommand
            Dim startTicks As Long = Now.Ticks

            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProduct), .CommandText = results.ProcName}
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                ' The lookup by "@ProductID" relies on CreateParameter prefixing the name it was
                ' given; a DBNull output is turned into an exception so the general Catch reports
                ' the save through Finalise instead of returning no id.
                If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ProductID")
                Else
                    ' DirectCast unboxes the Integer held by the output parameter into an
                    ' Integer?.
                    results.ReturnValue = DirectCast(cmd.Parameters("@ProductID").Value, Integer?)
                End If

                results.Finalise(exceptionMessage, startTicks, Nothing, Nothing, Nothing)

            Catch ex As Data.SqlClient.SqlException
                results.Finalise(exceptionMessage, startTicks, Nothing, Nothing, ex)
            Catch ex As Exception
                results.Finalise(exceptionMessage, startTicks, Nothing, ex, Nothing)
            Finally
                ' Runs in Finally, so the save-related cache expiry happens even when the
                ' procedure fails or throws.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
            ' Errors are carried in results rather than thrown, so callers learn of failure only
            ' through it.
            Return results
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try
    End Function
    ''' <summary>
    ''' Runs usp_DeleteProduct for one ProductID with the same open, execute, Finalise and close
    ''' steps as Save, but reads no output value.
    ''' </summary>
    Public Function Delete(ByVal ProductID As System.Nullable(Of Int32)) As DAL.Framework.ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim exceptionMessage As String = Nothing
        RENNONOR.LastActivityDateTime = Now
        Try
            params.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            Dim results As New DAL.Framework.ProcResult With {.ProcName = "usp_DeleteProduct", .RootName = "Product", .Parameters = params, .ProcType = Constants.Enums.ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New DAL.Framework.Connection
            Dim cmd As Data.SqlClient.SqlCommand
            Dim startTicks As Long = Now.Ticks

            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProduct), .CommandText = results.ProcName}
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                results.Finalise(exceptionMessage, startTicks, Nothing, Nothing, Nothing)

            Catch ex As Data.SqlClient.SqlException
                results.Finalise(exceptionMessage, startTicks, Nothing, Nothing, ex)
            Catch ex As Exception
                results.Finalise(exceptionMessage, startTicks, Nothing, ex, Nothing)
            Finally
                ' The delete-related cache expiry runs on success and failure alike.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
            Return results
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try
    End Function
End Class
End Namespace
