' Drops cached query results across silos after a quote is written or removed, so later reads go
' back to the database instead of serving rows from before the change. Quote.API calls
' ExpireSaveRelatedCache from the Finally block of Save and ExpireDeleteRelatedCache from the
' Finally block of Delete, so the clearing runs whether the stored procedure succeeded or raised
' an error. Each sub reaches every listed silo's Friend CacheItemList through RENNONOR.DataLayer
' and calls Clear on it; nothing is reloaded here. After clearing, a silo's Get finds no matching
' item, so MasterData stays Nothing and the silo runs its procedure again on the next call.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Namespace Silos.Quote
''' <summary>
''' Holds no state of its own, and both members are Shared and act only on the lists held by
''' RENNONOR.DataLayer. A silo whose results depend on quote data stays stale after a save or delete
''' unless its Clear line is added to the matching sub here, because nothing else in Save or Delete
''' expires caches.
''' </summary>
Public Class CacheExpiry

    'Every method needs to expire all functions which look at the same table/s
    Public Shared Sub ExpireSaveRelatedCache()

        'Job.CacheItem
        RENNONOR.DataLayer.[Job].CacheItemList.Clear()
        'Job_ByPurchaseOrder.CacheItem
        RENNONOR.DataLayer.[Job_ByPurchaseOrder].CacheItemList.Clear()
        'Job_CostSummary.CacheItem
        RENNONOR.DataLayer.[Job_CostSummary].CacheItemList.Clear()
        'Job_Editor.CacheItem
        RENNONOR.DataLayer.[Job_Editor].CacheItemList.Clear()
        'Job_List.CacheItem
        RENNONOR.DataLayer.[Job_List].CacheItemList.Clear()
        'Job_SimpleList.CacheItem
        RENNONOR.DataLayer.[Job_SimpleList].CacheItemList.Clear()
        'JobProduct.CacheItem
        RENNONOR.DataLayer.[JobProduct].CacheItemList.Clear()
        'JobProductItem.CacheItem
        RENNONOR.DataLayer.[JobProductItem].CacheItemList.Clear()
        'ProductionList.CacheItem
        RENNONOR.DataLayer.[ProductionList].CacheItemList.Clear()
        'ProductionList_List.CacheItem
        RENNONOR.DataLayer.[ProductionList_List].CacheItemList.Clear()
        'ProductionListItem.CacheItem
        RENNONOR.DataLayer.[ProductionListItem].CacheItemList.Clear()
        'ProductionListItem_ReturnToStock.CacheItem
        RENNONOR.DataLayer.[ProductionListItem_ReturnToStock].CacheItemList.Clear()
        'Quote.CacheItem
        RENNONOR.DataLayer.[Quote].CacheItemList.Clear()
        'Quote_Editor.CacheItem
        RENNONOR.DataLayer.[Quote_Editor].CacheItemList.Clear()
        'Quote_List.CacheItem
        RENNONOR.DataLayer.[Quote_List].CacheItemList.Clear()
        'Quote_Report.CacheItem
        RENNONOR.DataLayer.[Quote_Report].CacheItemList.Clear()
        'Quote_Search.CacheItem
        RENNONOR.DataLayer.[Quote_Search].CacheItemList.Clear()
        'QuoteItem_Report.CacheItem
        RENNONOR.DataLayer.[QuoteItem_Report].CacheItemList.Clear()
        'StockAllocation_Available.CacheItem
        RENNONOR.DataLayer.[StockAllocation_Available].CacheItemList.Clear()
        'StockAllocation_Available_List.CacheItem
        RENNONOR.DataLayer.[StockAllocation_Available_List].CacheItemList.Clear()
        'Timesheet.CacheItem
        RENNONOR.DataLayer.[Timesheet].CacheItemList.Clear()

    End Sub

        ''' <summary>
        ''' Clears the same lists as ExpireSaveRelatedCache, plus QuoteItem and QuoteOption, which
        ''' the save path leaves cached. For example, after Get(5) caches a Quote entry and
        ''' Delete(5) then runs, the Quote list is emptied here. The next Get(5) therefore finds no
        ''' item, stamps a new CacheItemID from Date.Now.Ticks and calls usp_GetQuote again instead
        ''' of returning the deleted row.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            'Job.CacheItem
            RENNONOR.DataLayer.[Job].CacheItemList.Clear()
            'Job_ByPurchaseOrder.CacheItem
            RENNONOR.DataLayer.[Job_ByPurchaseOrder].CacheItemList.Clear()
            'Job_CostSummary.CacheItem
            RENNONOR.DataLayer.[Job_CostSummary].CacheItemList.Clear()
            'Job_Editor.CacheItem
            RENNONOR.DataLayer.[Job_Editor].CacheItemList.Clear()
            'Job_List.CacheItem
            RENNONOR.DataLayer.[Job_List].CacheItemList.Clear()
            'Job_SimpleList.CacheItem
            RENNONOR.DataLayer.[Job_SimpleList].CacheItemList.Clear()
            'JobProduct.CacheItem
            RENNONOR.DataLayer.[JobProduct].CacheItemList.Clear()
            'JobProductItem.CacheItem
            RENNONOR.DataLayer.[JobProductItem].CacheItemList.Clear()
            'ProductionList.CacheItem
            RENNONOR.DataLayer.[ProductionList].CacheItemList.Clear()
            'ProductionList_List.CacheItem
            RENNONOR.DataLayer.[ProductionList_List].CacheItemList.Clear()
            'ProductionListItem.CacheItem
            RENNONOR.DataLayer.[ProductionListItem].CacheItemList.Clear()
            'ProductionListItem_ReturnToStock.CacheItem
            RENNONOR.DataLayer.[ProductionListItem_ReturnToStock].CacheItemList.Clear()
            'Quote.CacheItem
            RENNONOR.DataLayer.[Quote].CacheItemList.Clear()
            'Quote_Editor.CacheItem
            RENNONOR.DataLayer.[Quote_Editor].CacheItemList.Clear()
            'Quote_List.CacheItem
            RENNONOR.DataLayer.[Quote_List].CacheItemList.Clear()
            'Quote_Report.CacheItem
            RENNONOR.DataLayer.[Quote_Report].CacheItemList.Clear()
            'Quote_Search.CacheItem
            RENNONOR.DataLayer.[Quote_Search].CacheItemList.Clear()
            'QuoteItem.CacheItem
            RENNONOR.DataLayer.[QuoteItem].CacheItemList.Clear()
            'QuoteItem_Report.CacheItem
            RENNONOR.DataLayer.[QuoteItem_Report].CacheItemList.Clear()
            'QuoteOption.CacheItem
            RENNONOR.DataLayer.[QuoteOption].CacheItemList.Clear()
            'StockAllocation_Available.CacheItem
            RENNONOR.DataLayer.[StockAllocation_Available].CacheItemList.Clear()
            'StockAllocation_Available_List.CacheItem
            RENNONOR.DataLayer.[StockAllocation_Available_List].CacheItemList.Clear()
            'Timesheet.CacheItem
            RENNONOR.DataLayer.[Timesheet].CacheItemList.Clear()

        End Sub

End Class
End Namespace
