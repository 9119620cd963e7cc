' Returns report data for a quote, serving it from an in-memory cache when possible and otherwise
' from the stored procedure usp_GetQuote_Report. Get first drops cache items whose expiry has
' passed. It then looks for a live item whose QuoteID matches the request exactly. If there is
' none, it runs the procedure, caps the rows at the configured maximum and adds the new item to
' the cache. Errors are recorded in the item through Finalise, and a failed item is returned
' without being cached. CacheExists lets callers test for an item by its CacheItemID.
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.DataTableExtensions
Imports System.Linq

Namespace Silos.Quote_Report

    Public Class API

        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Items are added only by Get after MasterData is set, and they are removed by Get's
        ''' expiry sweep.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Quote_Report"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Returns True only when exactly one cached item carries this id; no match or a
                ' duplicate gives False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](
            Optional ByVal QuoteID As Integer? = Nothing) As CacheItem

            ' The new item starts with only QuoteID set, and it is replaced if a cached match is
            ' found.
            Dim RequestedCacheItem As New CacheItem(QuoteID)
            Dim ErrorMessage As String = Nothing

            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' The loop runs once for each item present at the start. Each taken item is
                ' re-added only if its expiry is still in the future. For example, with three
                ' items and one that expired at 10:00 when it is now 10:05, the loop runs three
                ' times and two items go back into the cache.
                For i As Integer = 1 To CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    If CacheItemList.TryTake(takenItem) AndAlso Not takenItem.ExpiryDateTime <= DateTime.Now Then
                        CacheItemList.Add(takenItem)
                    End If
                Next

                ' Items are searched from the latest expiry to the earliest, so if several match,
                ' the one that lives longest wins.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' Either way, reuse depends only on an exact QuoteID match as judged by
                    ' ExactMatch; Nothing is compared like any other value.
                    If cachedItem.IsMaxRows Then
                        If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.QuoteID, QuoteID) Then
                            RequestedCacheItem = cachedItem
                            Exit For
                        End If
                    Else
                        If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.QuoteID, QuoteID) Then
                            RequestedCacheItem = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' Cached items always carry MasterData, so only a request with no cached match
                ' reaches the query.
                If RequestedCacheItem.MasterData Is Nothing Then
                    ' The current tick count becomes the item's id, and CacheExists later looks
                    ' items up by that id.
                    RequestedCacheItem.CacheItemID = DateTime.Now.Ticks
                    RequestedCacheItem.ProcName = "usp_GetQuote_Report"
                    RequestedCacheItem.RootName = "Quote_Report"
                    RequestedCacheItem.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    RequestedCacheItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuote_Report)
                    RequestedCacheItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuote_Report)
                    ' Timeout, expiry minutes and row cap are all looked up for this procedure, so
                    ' they can differ from those of other silos.
                    RequestedCacheItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuote_Report)

                    Dim cn As New ZALRONOR.Common.DAL.Framework.Connection()
                    Dim cm As SqlCommand
                    Dim da As New SqlDataAdapter()
                    Dim dt As New DataTable

                    Dim StartTicks As Long = DateTime.Now.Ticks

                    RequestedCacheItem.Parameters = RequestedCacheItem.SQLParameters

                    Try
                        ' The hourglass is shown only when the database is actually queried, while
                        ' the outer Finally hides it on every call.
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cm = New SqlCommand() With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RequestedCacheItem.QueryTimeout,
                        .CommandText = RequestedCacheItem.ProcName
                    }
                        cm.Parameters.AddRange(RequestedCacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cm
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                        ' and the table is cut to its first 500 rows. If MaxRows is Nothing, the
                        ' comparison is not True and no cap is applied.
                        If dt.Rows.Count > RequestedCacheItem.MaxRows Then
                            RequestedCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(RequestedCacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        RequestedCacheItem.MasterData = dt

                        ' The item enters the cache before Finalise runs, so later calls can reuse
                        ' it while its expiry lasts.
                        CacheItemList.Add(RequestedCacheItem)

                        RequestedCacheItem.Finalise(ErrorMessage, StartTicks)

                    Catch ex As SqlException
                        RequestedCacheItem.Finalise(ErrorMessage, StartTicks, , , ex)
                    Catch ex As System.Exception
                        RequestedCacheItem.Finalise(ErrorMessage, StartTicks, , ex)
                    Finally
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed item leaves the method here, skipping the max-rows handler, but the
                    ' outer Finally still hides the hourglass.
                    If Not RequestedCacheItem.Success Then
                        Return RequestedCacheItem
                    End If

                End If

                ' IsMaxRows stays set on a cached item, so the handler also runs each time a
                ' capped result is served from the cache.
                If RequestedCacheItem.IsMaxRows Then
                    ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(RequestedCacheItem)
                End If

                Return RequestedCacheItem

            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

End Namespace
