Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports GeneralHelpers = ZALRONOR.Common.Helpers.GeneralHelpers
Imports RENNONOR = ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Helpers
Imports ParameterHelper = ZALRONOR.Common.DAL.Helpers.ParameterHelper
Imports Extensions = ZALRONOR.Common.DAL.Helpers.Extensions

Namespace Silos.JobProduct

    ''' <summary>
    ''' Reads, saves and deletes job products through stored procedures, and keeps read results in
    ''' an expiring in-memory cache.
    ''' </summary>
    Public Class API

        Public Sub New(
                    ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "JobProduct"

        ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID.
                Return Me.CacheItemList.Where(Function(f) f.CacheItemID = id).Count = 1
            End Get
        End Property

        ' if cache is valid, it returns it
        ' else it queries the db, then adds to cache and returns data
        Public Function [Get](
                    Optional ByVal DBSearchText As String = Nothing,
                    Optional ByVal ClientID As Integer? = Nothing,
                    Optional ByVal FilterProductTypeID As Integer? = Nothing,
                    Optional ByVal IsNotConsumable As Boolean = Nothing,
                    Optional ByVal JobID As Integer? = Nothing,
                    Optional ByVal JobProductID As Integer? = Nothing
                ) As CacheItem

            ' Step 3 treats an item without MasterData as a cache miss. A match in step 2 replaces
            ' this item with the cached one.
            Dim resultItem As New CacheItem(DBSearchText, ClientID, FilterProductTypeID, IsNotConsumable, JobID, JobProductID)
            Dim qs As String = Nothing ' for reporting

            RENNONOR.LastActivityDateTime = DateTime.Now() ' reset the inactivity timeout

            Try
                ' 1. remove any expired cacheItems
                Dim expiredItem As CacheItem = Nothing
                For i As Integer = 1 To Me.CacheItemList.Count
                    If Me.CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then
                        Me.CacheItemList.Add(expiredItem)
                    End If
                Next
                ' 2. check if we have a match on all search params
                ' DBSearchText must be an exact match
                ' For all others we dont mind if the search param is Nothing, what is important is that they are the same
                Dim rows As Integer? ' used in logic below
                ' Newest expiry comes first, so when several cached items qualify, the most
                ' recently loaded one is used.
                For Each item In Me.CacheItemList.OrderByDescending(Function(f) f.ExpiryDateTime)
                    ' A capped item holds only the first MaxRows rows, so filtering it for a
                    ' different search could miss rows. It is reused only for identical search
                    ' values.
                    If item.IsMaxRows Then
                        ' if this is true we must exactly match all search values
                        If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                        GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                        GeneralHelpers.ExactMatch(item.FilterProductTypeID, FilterProductTypeID) AndAlso
                        GeneralHelpers.ExactMatch(item.IsNotConsumable, IsNotConsumable) AndAlso
                        GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso
                        GeneralHelpers.ExactMatch(item.JobProductID, JobProductID) Then

                            resultItem = item ' we have a match
                            Exit For
                        End If
                    Else
                        ' if this is false then we resolve multiple cache items using linq
                        If item.DBSearchText <> DBSearchText Then Continue For

                        ' following logic relates to nullable field equality when a record was deleted AFTER we cache version v1 and BEFORE we refresh the cache, producing version of v2 in the second cache round trip to db

                        ' if there is a value, we cant apply linq filtering to v2 when looking at a cacheItem where this field is Nothing
                        rows = item.ClientID
                        ' A cached item with no ClientID holds every client and can be narrowed
                        ' later. One with a ClientID serves only that same ClientID.
                        If rows.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        ' This must match exactly because ApplyLinq is not given
                        ' FilterProductTypeID, so cached rows cannot be narrowed by it later.
                        If Not GeneralHelpers.ExactMatch(item.FilterProductTypeID, FilterProductTypeID) Then Continue For
                        ' only if set
                        If item.IsNotConsumable AndAlso (item.IsNotConsumable <> IsNotConsumable) Then Continue For
                        ' if there is a value, we cant apply linq filtering to v2 when looking at a cacheItem where this field is Nothing
                        rows = item.JobID
                        If rows.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then Continue For
                        ' if there is a value, we cant apply linq filtering to v2 when looking at a cacheItem where this field is Nothing
                        rows = item.JobProductID
                        If rows.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.JobProductID, JobProductID) Then Continue For

                        resultItem = item ' we have a match
                        Exit For
                    End If
                Next

                ' 3. if no hit, run the query to get a new data set and cache it
                If resultItem.MasterData Is Nothing Then
                    With resultItem
                        ' The load time in ticks becomes the ID that CacheExists looks up.
                        .CacheItemID = DateTime.Now.Ticks
                        .ProcName = "usp_GetJobProduct"
                        .RootName = "JobProduct"
                        .PerformanceLogThreshold = DataLayer.PerformanceLogThreshold
                        .QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobProduct)
                        .CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobProduct)
                        .MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobProduct)
                    End With

                    Dim conn As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim commandStartTick As Long = DateTime.Now.Ticks
                    resultItem.Parameters = resultItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        command = New SqlCommand() With
                    {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = resultItem.QueryTimeout,
                        .CommandText = resultItem.ProcName
                    }
                        command.Parameters.AddRange(resultItem.SQLParameters.ToArray)

                        adapter.SelectCommand = command

                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim dtRowCount = dt.Rows.Count
                        ' If MaxRows has no value the comparison is not True and no cap applies.
                        ' With 1,200 rows and MaxRows 1,000, the first 1,000 are cached and the
                        ' item is marked IsMaxRows.
                        If dtRowCount > resultItem.MaxRows Then
                            ' we have more rows than we are allowed to out of the database
                            ' so limit what we will cache to the maxRows specified
                            resultItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
                        End If

                        resultItem.MasterData = dt

                        ' A failure while filling or capping throws before this line, so nothing
                        ' is cached for it, and every cached item has MasterData set.
                        Me.CacheItemList.Add(resultItem)

                        resultItem.Finalise(qs, commandStartTick, Nothing, Nothing, Nothing)

                    Catch ex As SqlException
                        resultItem.Finalise(qs, commandStartTick, Nothing, Nothing, ex)
                    Catch ex As Exception
                        resultItem.Finalise(qs, commandStartTick, Nothing, ex, Nothing)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed load returns the unfiltered item without running the max-rows
                    ' handler.
                    If resultItem.Success = False Then
                        Return resultItem ' returning a cacheItem, but with Success = False
                    End If

                End If ' resultItem.MasterData = Nothing

                ' This runs on every request served by a capped item, whether it came from cache
                ' or from a fresh load.
                If resultItem.IsMaxRows Then
                    ' if we get to here we know we hit the max number of rows from the db.
                    ' we run on the basis that a useful event was not logged because the user did not realise so many rows existed in the db
                    ' in reality, more often than not we should not be choosing to pull down stupid numbers of records from the db
                    RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
                End If

                ' Only ClientID, IsNotConsumable, JobID and JobProductID are passed, which is why
                ' DBSearchText and FilterProductTypeID must already match exactly in step 2.
                Return resultItem.ApplyLinq(ClientID, IsNotConsumable, JobID, JobProductID)

            Finally
                ' This runs on every exit, including cache hits where the hourglass was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves a job product through usp_SaveJobProduct and puts the ID the procedure sends back
        ''' in ReturnValue. Errors from the database call are reported through Finalise rather than
        ''' thrown.
        ''' </summary>
        Public Function Save(
                ByVal ItemQty As Decimal?,
                ByVal JobID As Integer?,
                ByVal JobProductID As Integer?,
                ByVal ProductID As Integer?,
                ByVal ProductOptionID As Integer?
                ) As ProcResult

            Dim procParams As New List(Of SqlParameter)
            Dim qs As String = Nothing ' for reporting

            RENNONOR.LastActivityDateTime = DateTime.Now() ' reset the inactivity timeout

            Try

                procParams.Add(ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
                procParams.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                ' InputOutput lets the procedure write the saved row's ID back into this
                ' parameter.
                procParams.Add(ParameterHelper.CreateParameter("JobProductID", SqlDbType.Int, ParameterDirection.InputOutput, JobProductID))
                procParams.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                procParams.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))

                Dim returnValue As New ProcResult With {
                    .ProcName = "usp_SaveJobProduct",
                    .RootName = "JobProduct",
                    .Parameters = procParams,
                    .ProcType = ProcType.SAVE,
                    .PerformanceLogThreshold = DataLayer.PerformanceLogThreshold
                }
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim command As SqlCommand
                Dim commandStartTick As Long = DateTime.Now.Ticks
                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    command = New SqlCommand() With
                    {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveJobProduct),
                        .CommandText = returnValue.ProcName
                    }
                    command.Parameters.AddRange(procParams.ToArray)
                    command.ExecuteNonQuery()

                    ' The lookup by "@JobProductID" requires CreateParameter to have given the
                    ' parameter that name. A NULL ID is turned into an exception, so the catch
                    ' below reports it as a failed save.
                    If command.Parameters("@JobProductID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for JobProductID")
                    End If
                    returnValue.ReturnValue = CType(command.Parameters("@JobProductID").Value, Integer?)
                    returnValue.Finalise(qs, commandStartTick, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    returnValue.Finalise(qs, commandStartTick, Nothing, Nothing, ex)
                Catch ex As Exception
                    returnValue.Finalise(qs, commandStartTick, Nothing, ex, Nothing)
                Finally
                    ' This runs even when the call fails, so the related caches are cleared
                    ' whether or not the database changed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return returnValue
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one job product through usp_DeleteJobProduct. Errors from the database call are
        ''' reported through Finalise on the returned result.
        ''' </summary>
        Public Function Delete(
                ByVal JobProductID As Integer?
                ) As ProcResult

            Dim procParams As New List(Of SqlParameter)
            Dim qs As String = Nothing ' for reporting

            RENNONOR.LastActivityDateTime = DateTime.Now() ' reset the inactivity timeout

            Try

                procParams.Add(ParameterHelper.CreateParameter("JobProductID", SqlDbType.Int, ParameterDirection.Input, JobProductID))

                Dim returnValue As New ProcResult With {
                    .ProcName = "usp_DeleteJobProduct",
                    .RootName = "JobProduct",
                    .Parameters = procParams,
                    .ProcType = ProcType.DELETE,
                    .PerformanceLogThreshold = DataLayer.PerformanceLogThreshold
                }
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim command As SqlCommand
                Dim commandStartTick As Long = DateTime.Now.Ticks
                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    command = New SqlCommand() With
                    {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteJobProduct),
                        .CommandText = returnValue.ProcName
                    }
                    command.Parameters.AddRange(procParams.ToArray)
                    command.ExecuteNonQuery()

                    returnValue.Finalise(qs, commandStartTick, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    returnValue.Finalise(qs, commandStartTick, Nothing, Nothing, ex)
                Catch ex As Exception
                    returnValue.Finalise(qs, commandStartTick, Nothing, ex, Nothing)
                Finally
                    ' This runs even when the call fails, so the related caches are cleared
                    ' whether or not the row was deleted.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return returnValue
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Clears the job product cache and five related silo caches so that their next Get reloads
    ''' from the database.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Save and delete clear the same six lists, so a new cache built from job product data
        ''' must be added to both.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            Extensions.Clear(RENNONOR.DataLayer.JobProduct.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProduct_Required.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProduct_Total.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProductItem.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList)
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            Extensions.Clear(RENNONOR.DataLayer.JobProduct.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProduct_Required.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProduct_Total.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.JobProductItem.CacheItemList)
            Extensions.Clear(RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList)
        End Sub

    End Class

End Namespace
