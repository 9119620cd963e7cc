' Provides cached reads, saves and deletes of job product items through stored procedures. Get
' removes expired entries from CacheItemList and reuses the first cached item whose four filters
' cover the request. Otherwise it fetches, trims to the row cap and caches a new item, and in
' either case it passes all four filters to ApplyLinq. Save returns the key read from the
' JobProductItemID output parameter, while Delete only runs its procedure, and each runs the
' matching CacheExpiry routine in its Finally. Every public method stamps
' RENNONOR.LastActivityDateTime first and hides the hourglass last.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient

Namespace Silos.JobProductItem
    Public Class API
        ''' <summary>
        ''' Server, database and login used by every OpenConn call in this class.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' Counts cached items with this ID; only a single match returns True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim numResults = (From item In CacheItemList
                                  Where item.CacheItemID = id
                                  Select item).Count()

                Return (numResults = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "JobProductItem"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' IsNotConsumable defaults to False while the other filters default to Nothing; all four
        ''' go into the new item and to ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional IsNotConsumable As Boolean = False, Optional JobID As Integer? = Nothing, Optional JobProductItemID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing) As CacheItem
            Dim ci As New CacheItem(IsNotConsumable, JobID, JobProductItemID, ProductTypeID)
            Dim pk As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                'remove items from cache that have expired
                For n = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Each entry is taken once and re-added only if it expires after now, so an
                    ' item expiring at exactly this moment is dropped.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now() Then CacheItemList.Add(item)
                Next

                'iterate through cache items, order by newest first
                For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending

                    'check that cache items match criteria (only if parameters are supplied)
                    If item.IsMaxRows Then

                        ' Truncated results hold at most MaxRows rows, so reuse requires every
                        ' filter, the Boolean included, to pass ExactMatch.
                        If GeneralHelpers.ExactMatch(item.IsNotConsumable, IsNotConsumable) AndAlso GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso GeneralHelpers.ExactMatch(item.JobProductItemID, JobProductItemID) AndAlso GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
                            'yes all parameters match so use it to apply linq to
                            ci = item
                            Exit For
                        End If

                    Else

                        ' A cached True only serves True requests, while a cached False serves
                        ' both: cached False with a True request is eligible, but cached True with
                        ' a False request is skipped.
                        If item.IsNotConsumable AndAlso item.IsNotConsumable <> IsNotConsumable Then Continue For
                        ' For the nullable filters, Nothing in the cached item acts as a wildcard,
                        ' and a set value must pass ExactMatch against the request.
                        If Not item.JobID Is Nothing AndAlso Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then Continue For
                        If Not item.JobProductItemID Is Nothing AndAlso Not GeneralHelpers.ExactMatch(item.JobProductItemID, JobProductItemID) Then Continue For
                        If Not item.ProductTypeID Is Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For

                        'yep found eligible cache item so use it to apply linq to
                        ci = item
                        Exit For

                    End If

                Next

                'check if we found a cache item
                If ci.MasterData Is Nothing Then

                    ' The Ticks value doubles as the item's ID for CacheExists.
                    ci.CacheItemID = DateTime.Now.Ticks
                    ci.ProcName = "usp_GetJobProductItem"
                    ci.RootName = "JobProductItem"

                    ci.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, cache lifetime and row cap all come from the data layer settings
                    ' for usp_GetJobProductItem.
                    ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobProductItem)
                    ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobProductItem)
                    ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobProductItem)

                    Dim conn As New Connection

                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks = DateTime.Now.Ticks

                    ci.Parameters = ci.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ci.QueryTimeout,
                            .CommandText = ci.ProcName
                        }

                        cmd.Parameters.AddRange(ci.SQLParameters.ToArray())

                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount = dt.Rows.Count

                        ' With a cap of 1000 and 1200 rows returned, 1000 rows are kept and
                        ' IsMaxRows is set. That flag forces exact-match reuse and triggers
                        ' HandleDALIsMaxRows.
                        If rowCount > ci.MaxRows Then
                            ci.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable
                        End If

                        ci.MasterData = dt
                        ' Added to the shared list only after the fill has succeeded.
                        CacheItemList.Add(ci)

                        ci.Finalise(pk, startTicks, Nothing, Nothing, Nothing)

                    Catch sqlex As SqlException
                        ci.Finalise(pk, startTicks, Nothing, Nothing, sqlex)
                    Catch ex As Exception
                        ci.Finalise(pk, startTicks, Nothing, ex, Nothing)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        ' The adapter is created before the Try, so it is never Nothing here.
                        adapter.Dispose()
                    End Try

                    ' On failure the unfiltered item is returned so the caller can check Success.
                    If Not ci.Success Then Return ci

                End If

                If ci.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
                End If

                Return ci.ApplyLinq(IsNotConsumable, JobID, JobProductItemID, ProductTypeID)

            Finally
                ' Runs on cache hits too, when Show was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' All five arguments are required but nullable. JobProductItemID is InputOutput: its value
        ''' goes in and the procedure's value comes back.
        ''' </summary>
        Public Function Save(ItemQty As Decimal?, JobProductID As Integer?, JobProductItemID As Integer?, ProductID As Integer?, ProductOptionID As Integer?) As ProcResult

            Dim Params As New List(Of SqlParameter)

            Dim pk As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                Params.Add(ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
                Params.Add(ParameterHelper.CreateParameter("JobProductID", SqlDbType.Int, ParameterDirection.Input, JobProductID))
                Params.Add(ParameterHelper.CreateParameter("JobProductItemID", SqlDbType.Int, ParameterDirection.InputOutput, JobProductItemID))
                Params.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                Params.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))

                Dim ret As New ProcResult With {
                    .ProcName = "usp_SaveJobProductItem",
                    .RootName = "JobProductItem",
                    .Parameters = Params,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks = DateTime.Now.Ticks

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveJobProductItem),
                        .CommandText = ret.ProcName
                    }

                    cmd.Parameters.AddRange(Params.ToArray())

                    cmd.ExecuteNonQuery()

                    ' The lookup adds '@' to the name given to CreateParameter. A DBNull result
                    ' becomes an exception, so the general catch marks the save as failed.
                    If cmd.Parameters("@JobProductItemID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for JobProductItemID")
                    Else
                        ' DirectCast unboxes the returned Integer into Integer?.
                        ret.ReturnValue = DirectCast(cmd.Parameters("@JobProductItemID").Value, Integer?)
                    End If

                    ret.Finalise(pk, startTicks, Nothing, Nothing, Nothing)

                Catch sqlex As SqlException
                    ret.Finalise(pk, startTicks, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    ret.Finalise(pk, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Clears related caches even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return ret

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' No output parameter is read back; any exception from the call is passed to Finalise.
        ''' </summary>
        Public Function Delete(JobProductItemID As Integer?) As ProcResult

            Dim Params As New List(Of SqlParameter)

            Dim pk As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                Params.Add(ParameterHelper.CreateParameter("JobProductItemID", SqlDbType.Int, ParameterDirection.Input, JobProductItemID))

                Dim ret As New ProcResult With {
                    .ProcName = "usp_DeleteJobProductItem",
                    .RootName = "JobProductItem",
                    .Parameters = Params,
                    .ProcType = Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks = DateTime.Now.Ticks

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteJobProductItem),
                        .CommandText = ret.ProcName
                    }

                    cmd.Parameters.AddRange(Params.ToArray())

                    cmd.ExecuteNonQuery()

                    ret.Finalise(pk, startTicks, Nothing, Nothing, Nothing)

                Catch sqlex As SqlException
                    ret.Finalise(pk, startTicks, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    ret.Finalise(pk, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Clears the related caches whatever the outcome of the delete.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return ret

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
