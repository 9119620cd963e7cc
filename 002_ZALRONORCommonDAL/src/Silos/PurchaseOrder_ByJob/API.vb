' Returns a job's purchase orders from usp_GetPurchaseOrder_ByJob and caches each result in memory
' per JobID. Get first drops expired entries, then looks for a cached item with the same JobID.
' Only on a miss does it open a connection, fill a DataTable, cap it at MaxRows and add the item
' to the instance's cache list. The RENNONOR hooks wrap each call: the hourglass is shown before a
' query and hidden in the outer Finally. The max-rows handler fires for any returned item flagged
' as truncated. CacheItemList is Friend, so other silos' expiry code can clear it.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrder_ByJob

    Public Class API

        ''' <summary>
        ''' These credentials are used only when a cache miss opens a connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrder_ByJob"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' This returns True only when exactly one entry has the ID, so both a missing ID
                ' and a duplicated ID give False; IDs come from tick counts assigned on a miss.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal JobID As Integer? = Nothing) As CacheItem

            ' A fresh item carries the requested JobID, and a cache hit replaces it. Its
            ' MasterData being Nothing is what marks a miss below.
            Dim CurrentCacheItem As New CacheItem(JobID)
            Dim ModuleName As String = Nothing

            'Update the last activity datetime
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Clean expired cache items
                For n = 1 To CacheItemList.Count
                    ' Each item is taken once and put back only if still unexpired, so with 3
                    ' items and one expired, 2 remain. The count is captured when the loop starts.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Check for a matching CacheItem
                For Each item In (From cacheItem In CacheItemList
                                  Order By cacheItem.ExpiryDateTime Descending)

                    ' Both branches use the same JobID test, so a truncated cached result is
                    ' reused just like a full one. The descending expiry order makes the newest
                    ' matching entry win.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                            CurrentCacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                            CurrentCacheItem = item
                            Exit For
                        End If
                    End If

                Next

                If CurrentCacheItem.MasterData Is Nothing Then

                    ' This tick value is the ID that CacheExists looks up.
                    CurrentCacheItem.CacheItemID = Date.Now.Ticks
                    CurrentCacheItem.ProcName = "usp_GetPurchaseOrder_ByJob"
                    CurrentCacheItem.RootName = "PurchaseOrder_ByJob"
                    CurrentCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    CurrentCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_ByJob)
                    CurrentCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_ByJob)
                    ' MaxRows is nullable; when it is Nothing, the comparison further down yields
                    ' Nothing, which If treats as False, so no truncation happens.
                    CurrentCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_ByJob)

                    Dim conn As New Framework.Connection
                    Dim sqlCmd As SqlCommand
                    Dim adp As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim starttime As Long = Date.Now.Ticks

                    ' Parameters keeps its own list, because SQLParameters builds new parameter
                    ' objects on every read.
                    CurrentCacheItem.Parameters = CurrentCacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open the connection
                        conn.OpenConn(_appDbCredentials.Server,
                                      _appDbCredentials.Database,
                                      _appDbCredentials.UserName,
                                      _appDbCredentials.Password)

                        'Create a sql command
                        sqlCmd = New SqlCommand With {
                                        .Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = CurrentCacheItem.QueryTimeout,
                                        .CommandText = CurrentCacheItem.ProcName
                                        }
                        ' A fresh list is read here rather than reusing Parameters, since an
                        ' SqlParameter can belong to only one SqlParameterCollection at a time.
                        sqlCmd.Parameters.AddRange(CurrentCacheItem.SQLParameters.ToArray)

                        'Open the data
                        adp.SelectCommand = sqlCmd
                        ' BeginLoadData suspends notifications and constraint checks while Fill
                        ' loads the rows.
                        dt.BeginLoadData()
                        adp.Fill(dt)
                        dt.EndLoadData()

                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                        ' True and only the first 500 rows are kept.
                        If dt.Rows.Count > CurrentCacheItem.MaxRows Then
                            CurrentCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(CurrentCacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        CurrentCacheItem.MasterData = dt
                        ' The item is cached only when Fill succeeded; an exception skips this
                        ' line, so the next call with that JobID queries again.
                        CacheItemList.Add(CurrentCacheItem)
                        CurrentCacheItem.Finalise(ModuleName, starttime, Nothing, Nothing, Nothing)

                    Catch ex As SqlException
                        CurrentCacheItem.Finalise(ModuleName, starttime, Nothing, Nothing, ex)
                    Catch ex As Exception
                        CurrentCacheItem.Finalise(ModuleName, starttime, Nothing, ex, Nothing)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed item is returned early, so the max-rows handler is not invoked for
                    ' it.
                    If Not CurrentCacheItem.Success Then
                        Return CurrentCacheItem
                    End If

                End If

                ' Cached items keep their IsMaxRows flag, so this handler also fires on cache
                ' hits.
                If CurrentCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(CurrentCacheItem)
                End If

                Return CurrentCacheItem

            Finally
                ' This runs on every path, including cache hits where the hourglass was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
