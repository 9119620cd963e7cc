Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.JobOption
    ''' <summary>
    ''' Empties the listed silos' caches after a job option write, so their next Get reads from the
    ''' database.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clearing drops every entry regardless of filter or expiry time, and that includes this
        ''' silo's own JobOption cache.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' The calls are independent of each other, so their order only matters when one fails:
            ' if a Clear throws, the lines after it never run and those caches keep their old
            ' entries.
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            ' This silo's own JobOption cache is cleared in the middle of the list, after the six
            ' Job caches. An exception from any of those six leaves it still populated.
            RENNONOR.DataLayer.JobOption.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            ' The clearing reaches past the job and production list caches to stock allocation and
            ' timesheet caches as well.
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Clears the same sixteen caches as ExpireSaveRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            ' This list matches the save list line for line. A cache added to only one of the two
            ' methods would keep stale entries after the other kind of write.
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobOption.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            ' The method takes no key, so it cannot limit the clearing to the deleted job option.
            ' Every entry in all sixteen caches goes, even those unrelated to it.
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
