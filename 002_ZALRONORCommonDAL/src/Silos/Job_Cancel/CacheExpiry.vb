' Clears the record-level cache list of each silo whose data a job cancellation can change. After
' this, later reads query the database instead of returning entries from before the cancel. The
' Job_Cancel API calls this from the Finally block of Execute, so it runs even when the procedure
' fails. Besides the job, production, quote, stock allocation and timesheet caches, it also covers
' purchase orders and their lines, CommType_ByPurchaseOrder, and all three movement caches. That
' makes it wider than the expiry used after a totals recalculation.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Silos.CommType_ByPurchaseOrder
Imports ZALRONOR.Common.DAL.Silos.Job
Imports ZALRONOR.Common.DAL.Silos.Job_ByPurchaseOrder
Imports ZALRONOR.Common.DAL.Silos.Job_Cost
Imports ZALRONOR.Common.DAL.Silos.Job_CostSummary
Imports ZALRONOR.Common.DAL.Silos.Job_Editor
Imports ZALRONOR.Common.DAL.Silos.Job_List
Imports ZALRONOR.Common.DAL.Silos.Job_SimpleList
Imports ZALRONOR.Common.DAL.Silos.JobItem_Report
Imports ZALRONOR.Common.DAL.Silos.JobProduct
Imports ZALRONOR.Common.DAL.Silos.JobProduct_Required
Imports ZALRONOR.Common.DAL.Silos.JobProduct_StockRequiredList
Imports ZALRONOR.Common.DAL.Silos.JobProduct_Total
Imports ZALRONOR.Common.DAL.Silos.JobProductItem
Imports ZALRONOR.Common.DAL.Silos.Movement
Imports ZALRONOR.Common.DAL.Silos.Movement_CurrentStockReq
Imports ZALRONOR.Common.DAL.Silos.Movement_CurrentTotalStock
Imports ZALRONOR.Common.DAL.Silos.ProductionList
Imports ZALRONOR.Common.DAL.Silos.ProductionList_List
Imports ZALRONOR.Common.DAL.Silos.ProductionListItem
Imports ZALRONOR.Common.DAL.Silos.ProductionListItem_ReturnToStock
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder_ByJob
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder_List
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder_RecipientList
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderCreditLine
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Analysis
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Delivery
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_DeliveryList
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_GridList
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_List
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Search
Imports ZALRONOR.Common.DAL.Silos.Quote
Imports ZALRONOR.Common.DAL.Silos.Quote_Editor
Imports ZALRONOR.Common.DAL.Silos.Quote_List
Imports ZALRONOR.Common.DAL.Silos.Quote_Report
Imports ZALRONOR.Common.DAL.Silos.Quote_Search
Imports ZALRONOR.Common.DAL.Silos.StockAllocation
Imports ZALRONOR.Common.DAL.Silos.StockAllocation_Available
Imports ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List
Imports ZALRONOR.Common.DAL.Silos.Timesheet
Imports ZALRONOR.Common.Helpers

Namespace Silos.Job_Cancel

    ''' <summary>
    ''' Object to manage cache expiry
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CacheExpiry

        ''' <summary>
        ''' Expires the cache on all related stored procedure tables by calling the specific cache clearing static data methods
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub ExpireProcessRelatedCache()

            ' Clear all record level cache
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' The job caches come first; each one is emptied entirely, not just the entries for
            ' the cancelled job.
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            ' Entries for every purchase order are dropped, since only the JobID is known when
            ' cancelling.
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            ' Movement and Movement_CurrentTotalStock are cleared here but not after a totals
            ' recalculation, so stock figures are re-read after a cancel.
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            ' From here through PurchaseOrderLine_Search, the purchase order caches are cleared.
            ' The totals recalculation leaves these caches untouched.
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
            ' Quote caches are cleared here as well, matching the recalculation expiry.
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            ' Stock allocation caches are cleared so that availability is re-read once the
            ' cancelled job's allocations have changed.
            RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            ' A new silo whose data a cancellation can change needs its own Clear line here.
            ' Otherwise its cache keeps returning entries from before the cancel.
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
