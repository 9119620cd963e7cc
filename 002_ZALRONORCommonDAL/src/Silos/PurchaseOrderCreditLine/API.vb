' Reads, saves and deletes purchase order credit lines through stored procedures, and keeps read
' results in an in-memory cache held by each instance. Get first drops expired cache items, then
' looks for a cached item whose keys cover the request. Only on a miss does it run the read
' procedure, trim the rows to the configured maximum and store the new item. Save and Delete run
' their procedures directly and then clear this cache and related ones through CacheExpiry.
' Database errors are recorded on the returned object through Finalise rather than thrown, and
' each call's database work is bracketed by the optional hourglass callbacks.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.PurchaseOrderCreditLine

    Public Class API

#Region "Constructor"

        ''' <summary>
        ''' Nothing is opened here: the credentials are kept for the life of the instance and used
        ''' to open a fresh connection on every database call.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "DAL Base functionality"

        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "DAL Cache functionality"

        ''' <summary>
        ''' Holds one CacheItem per distinct read. The collection is thread-safe, and CacheExpiry
        ''' empties it after every Save or Delete attempt made here.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "PurchaseOrderCreditLine"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts the items with the given ID, so this is True only when exactly one
                ' matches. CacheItemID is stamped from clock ticks when an item is loaded.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Get"

        ''' <summary>
        ''' Both keys are optional. The caller gets a CacheItem that either comes from the cache or
        ''' was just loaded, and the caller should check its success before using its data.
        ''' </summary>
        Public Function [Get](Optional PurchaseOrderCreditLineID? As Integer = Nothing, Optional PurchaseOrderID? As Integer = Nothing) As CacheItem

            ' Starts as an empty item for the requested keys. If no cached item matches, this is
            ' the object that gets filled from the database and added to the cache.
            Dim cacheEntry As New CacheItem(PurchaseOrderCreditLineID, PurchaseOrderID)

            Dim webServiceSource As String = Nothing

            'Set last activity date/time for APS web service only
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Expire cache items that have passed their aliveTill date
                For n = 1 To CacheItemList.Count
                    Dim tryTakeCacheItem As CacheItem = Nothing
                    ' Takes Count items one at a time and puts back only the unexpired ones.
                    ' BlockingCollection's default FIFO queue means each item is examined once.
                    ' Example: of three items, one past its ExpiryDateTime, two remain.
                    If CacheItemList.TryTake(tryTakeCacheItem) AndAlso tryTakeCacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(tryTakeCacheItem)
                Next

                'Sort cached items (newest first) and find the most recent matching cache
                For Each item As CacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)

                    'MaxRows
                    If item.IsMaxRows Then

                        'Exact cache hit in larger result set
                        If GeneralHelpers.ExactMatch(item.PurchaseOrderCreditLineID, PurchaseOrderCreditLineID) AndAlso GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            ' Items are scanned newest first, so the most recently loaded match
                            ' wins. A truncated IsMaxRows item is reused only for an identical
                            ' request, because the rows it dropped could belong to a narrower
                            ' query.
                            cacheEntry = item

                            Exit For

                        Else
                            Continue For
                        End If

                    End If

                    'Cache is too big to fit request
                    If item.PurchaseOrderCreditLineID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.PurchaseOrderCreditLineID, PurchaseOrderCreditLineID) Then Continue For
                    ' A cached key of Nothing matches any requested value, so an item loaded for a
                    ' whole purchase order also serves a request for one of its credit lines. A
                    ' cached key that is set must pass ExactMatch against the request.
                    If item.PurchaseOrderID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then Continue For

                    'Hit!
                    cacheEntry = item
                    Exit For

                Next

                'Hydrate the cache item...
                If cacheEntry.MasterData Is Nothing Then

                    'Standard CacheItem stuff
                    cacheEntry.CacheItemID = Date.Now.Ticks
                    ' The command below reads ProcName, QueryTimeout, MaxRows and parameters from
                    ' this item, so all of them must be set before the query runs.
                    cacheEntry.ProcName = "usp_GetPurchaseOrderCreditLine"
                    cacheEntry.RootName = "PurchaseOrderCreditLine"
                    cacheEntry.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderCreditLine)
                    cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderCreditLine)
                    cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderCreditLine)

                    'DB Connection and data reader
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' Start time in ticks, which Finalise receives on the success path and on both
                    ' failure paths.
                    Dim startTime As Long = Date.Now.Ticks

                    'Parameters
                    cacheEntry.Parameters = cacheEntry.SQLParameters

                    Try

                        ' The null-conditional call does nothing when no handler is assigned.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open the connection
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        'Run the command and hydarte the cache item
                        cmd = New SqlCommand

                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = cacheEntry.QueryTimeout
                        cmd.CommandText = cacheEntry.ProcName
                        cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)

                        da.SelectCommand = cmd

                        ' BeginLoadData and EndLoadData suspend notifications and constraint
                        ' checks while Fill loads the rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Set IsMaxRows and trim master data
                        Dim rowCount As Integer = dt.Rows.Count

                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' the first 500 rows are kept. Exactly 500 rows is not flagged.
                        If rowCount > cacheEntry.MaxRows Then

                            cacheEntry.IsMaxRows = True
                            dt = (From row In dt.AsEnumerable Take cacheEntry.MaxRows).CopyToDataTable

                        End If

                        'Save the data
                        cacheEntry.MasterData = dt

                        'Add to cache
                        CacheItemList.Add(cacheEntry)

                        ' The item is added to the cache before Finalise runs. When Fill or the
                        ' open throws, the add is never reached, so a failed read is not cached
                        ' and runs again on the next call.
                        cacheEntry.Finalise(webServiceSource, startTime)

                    Catch ex As SqlException

                        ' SqlException must be caught before the general Exception. The two cases
                        ' pass the error to Finalise in different argument positions.
                        cacheEntry.Finalise(webServiceSource, startTime, , , ex)

                    Catch ex As Exception

                        cacheEntry.Finalise(webServiceSource, startTime, , ex)

                    Finally

                        ' Runs on success and on failure, so the connection and adapter are
                        ' released even when the open or Fill throws.
                        conn?.CloseConn()
                        conn.Dispose()

                        da.Dispose()

                    End Try

                    'Stop here when the query failed
                    If Not cacheEntry.Success Then Return cacheEntry

                End If

                'Log a warning when IsMaxRows occurs
                If cacheEntry.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)

                'apply Linq
                cacheEntry = cacheEntry.ApplyLinq(PurchaseOrderCreditLineID, PurchaseOrderID)

            Finally
                ' Runs on every exit, including a cache hit where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            ' On success the caller gets what ApplyLinq returned for the requested keys, which can
            ' be built from an item loaded for a broader query.
            Return cacheEntry

        End Function

#End Region

#Region "Save"

        ''' <summary>
        ''' Writes one credit line through usp_SavePurchaseOrderCreditLine, passing nullable
        ''' arguments as they come. The stored row's ID comes back as ReturnValue.
        ''' </summary>
        Public Function Save(CreditItemPrice? As Decimal, CreditItemQty? As Decimal, CreditLinePrice? As Decimal, CreditTypeID? As Integer, Notes As String, ProductID? As Integer, ProductOptionID? As Integer, PurchaseOrderCreditLineID? As Integer, PurchaseOrderID? As Integer, PurchaseOrderLineID? As Integer) As ProcResult

            'Parameters
            Dim parameters As New List(Of SqlParameter)

            Dim webServiceSource As String = Nothing

            'Set last activity date/time for APS web service only
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                parameters.Add(ParameterHelper.CreateParameter("CreditItemPrice", SqlDbType.Money, ParameterDirection.Input, CreditItemPrice))
                parameters.Add(ParameterHelper.CreateParameter("CreditItemQty", SqlDbType.Decimal, ParameterDirection.Input, CreditItemQty))
                parameters.Add(ParameterHelper.CreateParameter("CreditLinePrice", SqlDbType.Money, ParameterDirection.Input, CreditLinePrice))
                parameters.Add(ParameterHelper.CreateParameter("CreditTypeID", SqlDbType.Int, ParameterDirection.Input, CreditTypeID))
                parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
                ' This is the only InputOutput parameter. The caller's ID goes in, and the
                ' procedure's value is read back after execution.
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderCreditLineID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))

                'Result object
                Dim result As New ProcResult With {.ProcName = "usp_SavePurchaseOrderCreditLine", .RootName = "PurchaseOrderCreditLine", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()

                'DB Connection and data reader
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTime As Long = Date.Now.Ticks

                Try

                    'Open the connection
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Run the command and hydarte the cache item
                    cmd = New SqlCommand

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePurchaseOrderCreditLine)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    ' A DBNull output is turned into an exception so that the general catch
                    ' records it through Finalise. ReturnValue is then left unset. The lookup by
                    ' "@" name relies on the parameter created above carrying that name.
                    If cmd.Parameters("@PurchaseOrderCreditLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for PurchaseOrderCreditLineID")

                    result.ReturnValue = cmd.Parameters("@PurchaseOrderCreditLineID").Value

                    result.Finalise(webServiceSource, startTime)

                Catch ex As SqlException

                    result.Finalise(webServiceSource, startTime, , , ex)

                Catch ex As Exception

                    result.Finalise(webServiceSource, startTime, , ex)

                Finally

                    ' Runs even when the save failed, so related cached reads are discarded after
                    ' every attempt.
                    CacheExpiry.ExpireSaveRelatedCache()

                    conn?.CloseConn()
                    conn.Dispose()

                End Try

                ' Returned from inside the outer Try, so HideDALHourGlass still runs before the
                ' caller receives the result.
                Return result

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

#Region "Delete"

        ''' <summary>
        ''' Deletes by ID through usp_DeletePurchaseOrderCreditLine. Nothing is read back, so a
        ''' ProcResult finalised without an error is the only sign of success.
        ''' </summary>
        Public Function Delete(PurchaseOrderCreditLineID? As Integer) As ProcResult

            'Parameters
            Dim parameters As New List(Of SqlParameter)

            Dim webServiceSource As String = Nothing

            'Set last activity date/time for APS web service only
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' A Nothing ID is passed on to the procedure as it is, with no check here.
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderCreditLineID))

                'Result object
                Dim result As New ProcResult With {.ProcName = "usp_DeletePurchaseOrderCreditLine", .RootName = "PurchaseOrderCreditLine", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()

                'DB Connection and data reader
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTime As Long = Date.Now.Ticks

                Try

                    'Open the connection
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Run the command and hydarte the cache item
                    cmd = New SqlCommand

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeletePurchaseOrderCreditLine)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    result.Finalise(webServiceSource, startTime)

                Catch ex As SqlException

                    result.Finalise(webServiceSource, startTime, , , ex)

                Catch ex As Exception

                    result.Finalise(webServiceSource, startTime, , ex)

                Finally

                    ' As in Save, related caches are cleared whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    conn?.CloseConn()
                    conn.Dispose()

                End Try

                Return result

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
