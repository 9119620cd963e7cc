' Clears the cached item lists of twenty-two data-layer datasets after a purchase stock delivery,
' so later reads do not reuse entries from before it. These cover purchase orders and their lines,
' credits and deliveries, job products, stock movements and stock allocation. The delivery API
' calls the single shared method from its Finally block after every execution.
Imports ZALRONOR.Common.DAL.Helpers.Extensions
Imports ZALRONOR.Common.Helpers

Namespace Silos.Movement_PurchaseStockDelivery
'TI-1422
    Public Class CacheExpiry

        ''' <summary>
        ''' Each Clear is independent of the others, so their order carries no meaning. A dataset
        ''' that a delivery can change needs its own line here to be invalidated.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.CreditType_ByPurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        End Sub
    End Class


End Namespace
