' Clears the record-level cache list of each data silo whose results can change when job totals
' are recalculated. After this, later reads go back to the database instead of returning entries
' from before the recalculation. The Job_CalcTotals API calls this from the Finally block of
' Execute, so the clearing happens whether the procedure succeeded or failed. The method takes no
' arguments, so each listed cache is emptied completely rather than only for the job that was
' recalculated.
Imports ZALRONOR.Common.DAL.Helpers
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
Imports ZALRONOR.Common.DAL.Silos.Movement_CurrentStockReq
Imports ZALRONOR.Common.DAL.Silos.ProductionList
Imports ZALRONOR.Common.DAL.Silos.ProductionList_List
Imports ZALRONOR.Common.DAL.Silos.ProductionListItem
Imports ZALRONOR.Common.DAL.Silos.ProductionListItem_ReturnToStock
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

Namespace Silos.Job_CalcTotals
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
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            ' Every purchase order's entries are dropped, because the purchase order of the
            ' recalculated job is not known here.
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
            ' Movement_CurrentStockReq is the only movement cache cleared here. Movement and
            ' Movement_CurrentTotalStock are left alone, whereas the Job_Cancel expiry clears all
            ' three.
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            ' Quote caches are cleared along with the job caches, so quote screens also re-read
            ' after totals change.
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            ' A new silo whose results depend on job totals needs its own Clear line here.
            ' Otherwise its cached entries keep showing figures from before the recalculation.
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

        End Sub

    End Class
End Namespace
