' Empties the cache lists of the job, job product, production list, stock, quote, movement and
' timesheet data layer silos. After this, the next read of any of them misses its cache and goes
' back to the database. ExpireProcessRelatedCache is shared and keeps no state of its own.
' Job_Copy's Execute calls it after each copy attempt.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Job_Copy
    Public Class CacheExpiry
        ''' <summary>
        ''' Shared, so callers need no instance; it reaches each silo through RENNONOR.DataLayer,
        ''' not through arguments.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' The clears run in sequence with no handling, so an exception from any one of them
            ' leaves the lists after it uncleared.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobItem.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobOption.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()

            ' The list is not limited to Job-named silos; movement, production list, quote, stock
            ' allocation and timesheet caches are emptied too.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()

            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

        End Sub
    End Class
End Namespace
