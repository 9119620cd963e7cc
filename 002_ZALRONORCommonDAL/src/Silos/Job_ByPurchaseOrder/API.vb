' Serves Job_ByPurchaseOrder results from an in-memory cache and falls back to the
' usp_GetJob_ByPurchaseOrder stored procedure on a miss. Get first drops expired entries, then
' looks for an entry with the same PurchaseOrderID. Only when none is found does it open a
' connection with the constructor's credentials, load a DataTable, cap it at MaxRows and store it.
' When APIEdition is defined, the class keeps only the credentials field.
Imports ZALRONOR.Common.DAL.Silos.Job_ByPurchaseOrder
Imports Newtonsoft.Json
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

#If Not APIEdition Then
Namespace Silos.Job_ByPurchaseOrder
#End If
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

#If Not APIEdition Then
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Job_ByPurchaseOrder"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials
        End Sub

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID; two entries sharing an ID give
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal PurchaseOrderID As Integer? = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(
                 PurchaseOrderID:=PurchaseOrderID)

            Dim jsonParams As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Count is read once, so each entry present at the start is taken once and put
                ' back only if it has not expired.
                For n = 1 To CacheItemList.Count
                    Dim removedItem As CacheItem = Nothing
                    If CacheItemList.TryTake(removedItem) AndAlso removedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(removedItem)
                Next


                ' Entries are scanned latest expiry first, and a match needs an exact
                ' PurchaseOrderID match whether or not the entry was truncated.
                For Each item In CacheItemList.OrderByDescending(Function(cr) cr.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If

                Next
                ' A new item has no MasterData, so this branch runs only on a cache miss.
                If cacheItem.MasterData Is Nothing Then
                    ' Uses the current tick count as the entry's ID, which CacheExists later
                    ' matches against.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.ProcName = "usp_GetJob_ByPurchaseOrder"
                    cacheItem.RootName = "Job_ByPurchaseOrder"
                    cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJob_ByPurchaseOrder)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJob_ByPurchaseOrder)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJob_ByPurchaseOrder)

                    Dim conn As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' Start time in ticks, passed to Finalise on both the success and the failure
                    ' paths.
                    Dim runDurationTicks As Long = DateTime.Now.Ticks
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                        da.SelectCommand = cmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set
                        ' and only the first 500 rows are kept.
                        If dt.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        cacheItem.MasterData = dt
                        ' Only a fully loaded table reaches the cache, so a failed load leaves
                        ' nothing cached and the next call queries again.
                        Me.CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(jsonParams, runDurationTicks, Nothing, Nothing, Nothing)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors go to different Finalise arguments.
                        cacheItem.Finalise(jsonParams, runDurationTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        cacheItem.Finalise(jsonParams, runDurationTicks, Nothing, ex, Nothing)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed item is returned at once, which skips the max-rows handler; the
                    ' outer Finally still hides the hourglass.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If
                End If
                ' This runs for cached hits as well as fresh loads, so truncated data is reported
                ' on every call.
                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

                Return cacheItem
            Finally
                ' The hourglass is shown only on a miss but hidden on every call.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End If
    End Class
#If Not APIEdition Then
End Namespace
#End If
