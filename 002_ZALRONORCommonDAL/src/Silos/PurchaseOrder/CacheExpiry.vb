' Throws away cached results after a purchase order is saved, so later reads go back to the
' database instead of serving data cached before the save. API.Save calls ExpireSaveRelatedCache
' from its Finally block, so the clearing runs after every save attempt, whether the stored
' procedure succeeded, raised a SqlException or failed in some other way. Lists are emptied
' outright rather than expired one by one.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrder

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears each listed silo's CacheItemList through RENNONOR.DataLayer. A new silo whose
        ''' results depend on purchase orders must be added here, or it will keep serving stale rows
        ''' until its items expire.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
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
            ' The PurchaseOrder list is cleared too, so a later Get cannot return a row cached
            ' before the save.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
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
