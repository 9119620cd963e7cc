' Clears whole cache lists of data-layer silos for jobs, job products, production lists, quotes,
' stock allocations, stock movements and timesheets. Execute calls it from its Finally block, so
' these caches are emptied after both successful and failed runs.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Job_UnMarkAsComplete
Public Class CacheExpiry
    ''' <summary>
    ''' Shared, so no instance is needed. Each list is emptied completely rather than searched for
    ''' entries tied to one job, so any cached entry in these silos is discarded.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Each Clear is independent of the others, so the order of these calls has no effect on
        ' the outcome.
        Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub
End Class
End Namespace
