' Clears the cached query results of 27 data-layer silos after purchase order totals are
' recalculated; CalcTotals calls it from its Finally block. Its one shared method passes each
' silo's CacheItemList from RENNONOR.DataLayer to Helpers.Extensions.Clear, one after another.
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrder_CalcTotals

    Public Class CacheExpiry
        ''' <summary>
        ''' Every listed cache is emptied regardless of which purchase order changed, so cached
        ''' entries for unrelated orders are dropped too. For PurchaseOrder_ByJob, this means the
        ''' next Get misses and queries again.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Clear is called in shared-method form, so each list is passed explicitly rather than
            ' through extension syntax.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Job_Cost.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Job_CostSummary.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.JobProduct_Required.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.JobProduct_Total.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Movement.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProductionListItem.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrder.CacheItemList)
            ' CacheItemList is Friend, so this call works only from inside the same assembly.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.StockAllocation.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.StockAllocation_Available.CacheItemList)
            ' A silo left out of this list keeps its cached rows after totals are recalculated, so
            ' any new silo that depends on purchase order totals needs a line here.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList)
        End Sub
    End Class

End Namespace
