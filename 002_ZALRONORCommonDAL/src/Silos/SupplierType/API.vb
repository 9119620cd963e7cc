' Provides cached reads and uncached writes of supplier type rows through stored procedures. Get
' first drops expired entries from the shared CacheItemList. It then reuses the newest compatible
' entry, or loads the whole table into a new one, and returns a filtered copy made by ApplyLinq.
' Save and Delete each run one procedure and record the outcome on a ProcResult through Finalise.
' Both then clear the related caches through CacheExpiry, whether or not the call succeeded.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.SupplierType
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' CacheExpiry clears this list. During expiry each item is taken from the front and added back
    ''' at the end, which relies on BlockingCollection storing items in a first-in, first-out queue
    ''' by default.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SupplierType"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID, so both zero and duplicate matches give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(
                Function(item)
                    Return item.CacheItemID = id
                End Function).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "Get"
    ''' <summary>
    ''' With IsActive True only active rows are returned; with False every cached row is returned,
    ''' as decided by the filter in ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = False) As CacheItem
        Dim cacheEntry As New CacheItem(IsActive)
        Dim procStatus As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'If there is a cache flush it by removing any cache whose expiry time has passed
            For n = 1 To CacheItemList.Count
                ' The loop runs Count times, so each entry present at the start is taken once.
                ' Unexpired entries go back at the end and expired ones are dropped. For example,
                ' an entry expiring at 10:05 survives a call at 10:04 and is dropped by a call at
                ' 10:06.
                Dim expired As CacheItem = Nothing
                If CacheItemList.TryTake(expired) AndAlso expired.ExpiryDateTime > Date.Now Then CacheItemList.Add(expired)
            Next
            'If there is still a cache, select a cache that has same parameters and is Active or not Active
            'Sort on ExpiryDateTime descending. Select the first match
            For Each cached In CacheItemList.OrderByDescending(
                Function(item)
                    ' Latest expiry first, so the most recently loaded compatible entry wins.
                    Return item.ExpiryDateTime
                End Function)
                ' A truncated entry lacks some rows, so it is reused only when ExactMatch accepts
                ' its IsActive against the requested one.
                If cached.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cached.IsActive, IsActive) Then
                        cacheEntry = cached
                        Exit For
                    End If
                Else
                    ' An entry loaded with IsActive False holds every row and can serve either
                    ' request, because ApplyLinq filters afterwards. An entry loaded with True
                    ' holds only what the procedure returned for active rows, so it cannot serve a
                    ' False request.
                    If cached.IsActive AndAlso Not cached.IsActive = IsActive Then
                        'not a match as we ALWAYS want full active list
                        Continue For
                    End If
                    cacheEntry = cached
                    Exit For
                End If
            Next
            'No cache available so get data from db. We will load a whole table 
            If cacheEntry.MasterData Is Nothing Then
                'Additional parameters must be passed to SQLParameters except for the paging ones
                cacheEntry.CacheItemID = Date.Now.Ticks
                cacheEntry.ProcName = "usp_GetSupplierType"
                cacheEntry.RootName = "SupplierType"
                cacheEntry.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierType)
                cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierType)
                cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierType)
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on every read. The list stored
                ' here and the one attached to the command below are therefore separate instances,
                ' and no parameter is added to two collections.
                cacheEntry.Parameters = cacheEntry.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheEntry.QueryTimeout,
                            .CommandText = cacheEntry.ProcName
                    }
                    cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill runs, and EndLoadData turns them back on.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' Example: with MaxRows 1000 and 1200 rows returned, IsMaxRows becomes True
                    ' and only the first 1000 rows are kept.
                    If dt.Rows.Count > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheEntry.MaxRows).CopyToDataTable
                    End If
                    cacheEntry.MasterData = dt
                    ' The entry is cached only when the fill gets this far; an exception jumps to
                    ' a Catch before the entry is added.
                    CacheItemList.Add(cacheEntry)
                    cacheEntry.Finalise(procStatus, startTicks, Nothing, Nothing, Nothing)
                Catch myException As SqlException
                    cacheEntry.Finalise(procStatus, startTicks, Nothing, Nothing, myException)
                Catch ex As Exception
                    cacheEntry.Finalise(procStatus, startTicks, Nothing, ex, Nothing)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' A failed load returns the unfiltered entry with the state Finalise recorded, and
                ' skips the max-rows handler and ApplyLinq.
                If Not cacheEntry.Success Then
                    Return cacheEntry
                End If
            End If
            'At this point we have old cache or just retrieved cache 
            If cacheEntry.IsMaxRows Then
                ' Lets the caller react to truncated data, both on a cache hit and on a fresh
                ' load.
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If
            ' ApplyLinq returns a new CacheItem holding a copied or filtered table, so callers
            ' never receive the cached DataTable itself.
            Return cacheEntry.ApplyLinq(IsActive)
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' Runs usp_SaveSupplierType and returns the SupplierTypeID that the procedure writes back.
    ''' Errors, including a missing ID, are recorded on the ProcResult and not thrown to the caller.
    ''' </summary>
    Public Function Save(IsActive As Boolean, SupplierTypeID As Int32?, SupplierTypeName As String) As ProcResult
        Dim q As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim procStatus As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            ' InputOutput so that the procedure can write back the ID of the row it saved.
            params.Add(ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierTypeID))
            params.Add(ParameterHelper.CreateParameter("SupplierTypeName", SqlDbType.VarChar, ParameterDirection.Input, SupplierTypeName))
            q = New ProcResult With {
                    .ProcName = "usp_SaveSupplierType",
                    .RootName = "SupplierType",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierType),
                        .CommandText = q.ProcName
                }
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                ' A DBNull ID is turned into an exception, which the general Catch below records
                ' through Finalise.
                If cmd.Parameters("@SupplierTypeID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for SupplierTypeID")
                Else
                    q.ReturnValue = CType(cmd.Parameters("@SupplierTypeID").Value, Int32?)
                End If
                q.Finalise(procStatus, startTicks, Nothing, Nothing, Nothing)
            Catch myException As SqlException
                q.Finalise(procStatus, startTicks, Nothing, Nothing, myException)
            Catch ex As Exception
                q.Finalise(procStatus, startTicks, Nothing, ex, Nothing)
            Finally
                ' Placed in Finally, so the dependent caches are cleared even when the save
                ' failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
            Return q
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Runs usp_DeleteSupplierType for one ID. Exceptions are recorded on the ProcResult, and the
    ''' related caches are cleared afterwards whatever the outcome.
    ''' </summary>
    Public Function Delete(SupplierTypeID As Int32?) As ProcResult
        Dim q As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim procStatus As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            params.Add(ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.Input, SupplierTypeID))
            q = New ProcResult With {
                .ProcName = "usp_DeleteSupplierType",
                .RootName = "SupplierType",
                .Parameters = params,
                .ProcType = Enums.ProcType.DELETE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplierType),
                    .CommandText = q.ProcName
                }
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                q.Finalise(procStatus, startTicks, Nothing, Nothing, Nothing)
            Catch myException As SqlException
                q.Finalise(procStatus, startTicks, Nothing, Nothing, myException)
            Catch ex As Exception
                q.Finalise(procStatus, startTicks, Nothing, ex, Nothing)
            Finally
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
            Return q
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class
End Namespace
