' Reads production lists through a stored procedure, keeps the loaded results in an in-memory
' cache, and deletes production lists. Get first drops expired entries from CacheItemList and then
' reuses the cached item that matches the requested ID. Only on a miss does it open a connection
' with the constructor's credentials, fill a DataTable, cap it at MaxRows and add it to the cache.
' Delete runs its procedure directly and then calls CacheExpiry.ExpireDeleteRelatedCache. Both
' methods record outcome, timing and errors through Finalise and wrap the work in the RENNONOR
' hourglass callbacks.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Linq

Namespace Silos.ProductionList
    Public Class API
#Region "Implementation Specifics"

        ''' <summary>
        ''' Connection details used by every OpenConn call in this class; set once by the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Cached results shared by all Get calls on this instance; BlockingCollection allows
        ''' concurrent takes and adds while expiry runs.
        ''' </summary>
        Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "ProductionList"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; no match and duplicate matches both
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Returns a cached or freshly loaded item. Database errors are caught and recorded on the
        ''' returned item through Finalise rather than thrown, and a Nothing ID is matched by
        ''' ExactMatch like any other value.
        ''' </summary>
        Public Function [Get](
                              Optional ProductionListID As Integer? = Nothing
                              ) As CacheItem
            ' Starts as an empty item; if no cache entry matches, its Nothing MasterData is what
            ' triggers the database load below.
            Dim result As New CacheItem(ProductionListID)
            Dim ProcessedOK As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Expire cache
                Dim pending As Integer = CacheItemList.Count
                ' Each pending item is taken once. The default queue backing puts survivors back
                ' at the end, so the loop does not revisit them, and items whose ExpiryDateTime
                ' has passed are simply not re-added.
                For i As Integer = 1 To pending
                    Dim taken As CacheItem = Nothing
                    ' Stops early if another caller emptied the collection in the meantime.
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    If taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so when several entries match the same ID, the most
                ' recently refreshed one wins.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ProductionListID, ProductionListID) Then
                            result = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.ProductionListID, ProductionListID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                If result.MasterData Is Nothing Then
                    ' The load time in ticks becomes the unique key that CacheExists checks.
                    result.CacheItemID = Date.Now.Ticks
                    result.ProcName = "usp_GetProductionList"
                    result.RootName = "ProductionList"
                    result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, expiry minutes and row cap are each looked up per procedure from
                    ' the DataLayer settings.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductionList)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductionList)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductionList)

                    Dim conn As New Connection
                    Dim dba As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTime As Long = Date.Now.Ticks
                    result.Parameters = result.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        Dim cmd As New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }

                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        dba.SelectCommand = cmd
                        dt.BeginLoadData()
                        dba.Fill(dt)
                        dt.EndLoadData()

                        Dim rows As Integer = dt.Rows.Count
                        ' For example, with MaxRows 500 and 620 returned rows, IsMaxRows becomes
                        ' True and only the first 500 rows are kept.
                        If rows > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = dt

                        ' Reached only after a successful fill, so failed loads never enter the
                        ' cache.
                        CacheItemList.Add(result)

                        result.Finalise(ProcessedOK, startTime, Nothing, Nothing, Nothing)
                    Catch ex As SqlException
                        result.Finalise(ProcessedOK, startTime, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(ProcessedOK, startTime, Nothing, ex, Nothing)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        dba.Dispose()
                    End Try
                    ' A failed load returns here and skips the max-rows callback.
                    If result.Success = False Then Return result
                End If

                ' Also runs for cache hits, because IsMaxRows is stored on the cached item.
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                Return result

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one production list by ID. Errors are recorded on the returned ProcResult and
        ''' are not rethrown.
        ''' </summary>
        Public Function Delete(
            ProductionListID As Integer?
        ) As ProcResult
            Dim params As New List(Of SqlParameter)
            Dim ProcessedOK As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                params.Add(ParameterHelper.CreateParameter("ProductionListID", SqlDbType.Int, ParameterDirection.Input, ProductionListID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_DeleteProductionList",
                    .RootName = "ProductionList",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke
                Dim conn As New Connection
                Dim comm As SqlCommand
                Dim startTime As Long = Date.Now.Ticks
                Try
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    comm = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductionList),
                        .CommandText = result.ProcName
                    }
                    comm.Parameters.AddRange(params.ToArray)
                    comm.ExecuteNonQuery()
                    result.Finalise(ProcessedOK, startTime, Nothing, Nothing, Nothing)
                Catch ex As SqlException
                    result.Finalise(ProcessedOK, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(ProcessedOK, startTime, Nothing, ex, Nothing)
                Finally
                    ' Inside Finally, so related caches are expired whether or not the delete
                    ' succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function

    End Class
End Namespace
