Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Quote_Cancel

Public Class CacheExpiry

  ''' <summary>
  ''' Empties each listed silo cache at once instead of waiting for item expiry. A new silo holding
  ''' job, quote, production, stock or timesheet data needs its own Clear line here, or it will keep
  ''' serving entries cached before the cancel.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    RENNONOR.DataLayer.Job.CacheItemList.Clear()
    RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
    RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
    RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
    RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
    RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
    RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
    RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
    RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
    RENNONOR.DataLayer.Quote.CacheItemList.Clear()
    RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
    RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
    RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
    RENNONOR.DataLayer.QuoteItem_Report.CacheItemList.Clear()
    RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
    RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
  End Sub

End Class

End Namespace
