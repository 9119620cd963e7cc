Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Job
    ''' <summary>
    ''' Each call empties whole caches, not just the entries for one job, so every listed silo
    ''' re-reads from the database on its next request.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Runs after a job is saved. Any silo whose results can include job data must be listed
        ''' here, or it keeps returning old rows until its entries expire.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' The clears take no job id and run unconditionally, so their cost is the same whether
            ' one job changed or many. Nothing here catches exceptions, so if one Clear throws,
            ' the silos listed after it keep their entries. The calls are in alphabetical order by
            ' silo name, which makes it easier to check this list against the delete list below.
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            ' JobItem_Report is cleared on save, but JobItem and JobOption are not. Their cached
            ' rows stay in place until a delete calls the second method.
            RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            ' Movement_CurrentStockReq is the only movement silo cleared on save. Movement and
            ' Movement_CurrentTotalStock keep their entries here and are emptied only by
            ' ExpireDeleteRelatedCache.
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            ' The Quote, StockAllocation and Timesheet clears from this line down are repeated in
            ' the same order at the end of the delete list. If a silo is added here, it must also
            ' be added there so the delete list still contains the whole save list.
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Runs after a job is deleted. This list contains every silo in the save list plus the
        ''' comm type, job item, job option, movement and purchase order silos, so their results are
        ''' also rebuilt from the database.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' The list has 44 clears: the 27 from the save list plus 17 more.
            ' CommType_ByPurchaseOrder is first only because of alphabetical order, not because it
            ' has to be cleared before the job silos.
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            ' JobItem and JobOption are cleared only on delete. Their results can therefore differ
            ' from the database after a save until a delete runs or their entries expire.
            RENNONOR.DataLayer.JobItem.CacheItemList.Clear()
            RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.JobOption.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            ' Movement and Movement_CurrentTotalStock sit on either side of
            ' Movement_CurrentStockReq, so all three movement silos are emptied after a delete.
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
            ' From here to the end, the clears match the tail of the save list one for one: Quote,
            ' Quote_Editor, Quote_List, Quote_Report, Quote_Search, the three StockAllocation
            ' silos and Timesheet.
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
