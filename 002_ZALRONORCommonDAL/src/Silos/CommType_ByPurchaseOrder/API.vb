' Serves purchase-order lookups from usp_GetCommType_ByPurchaseOrder through a per-instance cache
' of CacheItem objects. Each Get first drops expired items. It then reuses the latest-expiring
' item whose PurchaseOrderID matches exactly. Only when there is no match does it open a
' connection, fill a DataTable, cap it at MaxRows and add the new item to CacheItemList. The
' cached instance itself is returned, so callers share its MasterData. The ShowDALHourGlass,
' HideDALHourGlass and HandleDALIsMaxRows callbacks are raised around the work and do nothing when
' unset.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Silos.CommType_ByPurchaseOrder
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CommType_ByPurchaseOrder"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID; no match or duplicate IDs give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
        Optional PurchaseOrderID As Integer? = Nothing
        ) As CacheItem

        ' Starts empty with the requested ID. Its MasterData stays Nothing unless a cached match
        ' replaces it, and that is what the database-load test below checks.
        Dim cacheItem As New CacheItem(PurchaseOrderID)
        Dim errorText As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            '### Clear down those Silo'd items that have expired ###
            Dim takenItem As CacheItem = Nothing
            ' The bound is read once, so each item present at the start is taken once. It is
            ' re-added only if its ExpiryDateTime is still in the future; expired items are simply
            ' not put back.
            For i As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
            Next

            '### Check if existing cacheItem overlaps ###
            For Each siloItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A match ends the search at the latest-expiring item, whether or not that item
                ' was truncated.
                If siloItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(siloItem.PurchaseOrderID, PurchaseOrderID) Then
                        cacheItem = siloItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(siloItem.PurchaseOrderID, PurchaseOrderID) Then
                        cacheItem = siloItem
                        Exit For
                    End If
                End If
            Next

            If cacheItem.MasterData Is Nothing Then
                ' The current time in ticks becomes the new item's ID, which is the value
                ' CacheExists looks up.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.ProcName = "usp_GetCommType_ByPurchaseOrder"
                cacheItem.RootName = "CommType_ByPurchaseOrder"

                '### Logging Metrics ###
                cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCommType_ByPurchaseOrder)

                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCommType_ByPurchaseOrder)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCommType_ByPurchaseOrder)

                '### Make DB Call ###
                Dim sqlConnection As New Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim sqlAdapter As New SqlClient.SqlDataAdapter
                Dim sqlDataTable As New DataTable
                Dim startTime As Long = DateTime.Now.Ticks

                '### Set up SQL Parameters ### 
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    ShowDALHourGlass?.Invoke()
                    sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlCommand = New SqlClient.SqlCommand With {
                        .Connection = sqlConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlAdapter.SelectCommand = sqlCommand

                    sqlDataTable.BeginLoadData()
                    sqlAdapter.Fill(sqlDataTable)
                    sqlDataTable.EndLoadData()

                    'Test for Maxrows breach
                    If sqlDataTable.Rows.Count > cacheItem.MaxRows Then
                        ' Example: with MaxRows 500 and 620 rows returned, the item is flagged and
                        ' only the first 500 rows are kept.
                        cacheItem.IsMaxRows = True
                        sqlDataTable = (From row In sqlDataTable Take cacheItem.MaxRows).CopyToDataTable
                    End If
                    cacheItem.MasterData = sqlDataTable
                    ' The item is added only after Fill succeeds, so a failed query leaves nothing
                    ' in the cache.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(errorText, startTime, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    cacheItem.Finalise(errorText, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    cacheItem.Finalise(errorText, startTime, Nothing, ex, Nothing)
                Finally
                    ' Runs on success and failure alike, closing the connection and releasing the
                    ' adapter.
                    sqlConnection?.CloseConn()
                    sqlConnection.Dispose()
                    sqlAdapter.Dispose()
                End Try

                'Exit if this Get failed
                If Not cacheItem.Success Then Return cacheItem
            End If

            'Handle MaxRows breach
            If cacheItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(cacheItem)

            ' Cache hits reach this point too, so a reused truncated item raises
            ' HandleDALIsMaxRows again.
            Return cacheItem

        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
