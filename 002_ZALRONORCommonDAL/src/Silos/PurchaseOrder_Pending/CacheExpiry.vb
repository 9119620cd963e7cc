' Empties the cached item lists of a fixed set of RENNONOR.DataLayer members in one call. These
' cover job, job product, movement, production list, purchase order, purchase order line, stock
' allocation, timesheet and comm type entries. The class keeps no state of its own, and its one
' shared method only clears lists and loads nothing back. After it runs, a Get that checks its
' list before the database, as the recipient-list Get shown here does, finds nothing and must
' query again.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrder_Pending
Public Class CacheExpiry

    ''' <summary>
    ''' Shared, so callers need no instance. The clears run one after another with no error
    ''' handling, so an exception from one leaves every later list in this sequence still filled.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' No line depends on an earlier one having run, so the order of these clears carries no
        ' meaning and a member can be added or dropped on its own.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        ' The purchase order group includes PurchaseOrder_RecipientList, so recipient lists cached
        ' for any purchase order are dropped along with the order data.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        ' Timesheet is the last list cleared, so it is emptied only when every clear above it has
        ' completed without throwing.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

    End Sub

End Class
End Namespace
