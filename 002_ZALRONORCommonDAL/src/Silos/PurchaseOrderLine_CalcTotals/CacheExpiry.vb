' Empties the CacheItemList of 27 silos held under RENNONOR.DataLayer, covering purchase orders
' and their lines, jobs and job products, movements, production list items, stock allocations and
' CommType_ByPurchaseOrder. API.Execute calls it from its Finally block after every run of the
' totals procedure, whether that run succeeded or failed. The clears are plain sequential calls
' with no locking or error handling here, so an exception from one clear leaves the silos after it
' in the list untouched.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine_CalcTotals
Public Class CacheExpiry
    ''' <summary>
    ''' Shared, so the API can call it without an instance. A silo left off this list keeps its
    ''' CacheItemList exactly as it was after a recalculation.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear
        RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear
        RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear
        RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear
        RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear
        RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear
        RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear
        RENNONOR.DataLayer.Movement.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
        ' The analysis silo is cleared as well, so its cached entries, keyed by the filter
        ' CacheItem above, do not outlive a recalculation.
        RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
        RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear
        RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear
        RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear
    End Sub
End Class
End Namespace
