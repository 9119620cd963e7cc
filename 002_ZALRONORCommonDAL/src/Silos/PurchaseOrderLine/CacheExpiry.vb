' Empties the cached entries held in a fixed set of RENNONOR.DataLayer members, with one Clear
' call per member, so later lookups through those members cannot be answered from entries cached
' earlier. Two shared methods do this and differ only in how many lists they clear. The delete
' method clears every list the save method clears, plus nine more covering job, job product,
' production list and timesheet members. The calls do not depend on one another, so their order
' has no effect. Neither method takes input or returns a value.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine
''' <summary>
''' Has only shared methods, so callers use it without an instance, and it keeps no state of its
''' own.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears 27 lists covering purchase orders and their lines, stock movement, stock allocation,
    ''' production list items and job costing. The list is fixed, so a new member that holds
    ''' dependent cached data must be added here by hand, or its stale entries will outlive a save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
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

    ''' <summary>
    ''' Clears 36 lists. These are the 27 cleared on the save path plus Job, Job_Editor, Job_List,
    ''' Job_SimpleList, JobProduct, JobProductItem, ProductionList, ProductionList_List and
    ''' Timesheet, so a delete drops cached job-related data more widely than a save does.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ' Job is one of the nine lists cleared only on this path; Job_ByPurchaseOrder on the next
        ' line is cleared on both paths.
        RENNONOR.DataLayer.Job.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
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
        ' Timesheet is cleared here and not in the save method.
        RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

End Class
End Namespace
