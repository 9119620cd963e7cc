' Empties cached query results after a cab type is saved or deleted, so the next read of each
' affected silo goes to the database. Save and Delete in the CabType API call these methods from
' their Finally blocks. Both methods clear the same 21 lists in the same order: the cab type list
' itself plus the job, quote, production list, stock allocation and timesheet silos. Each list is
' emptied whole, not just the items touching the changed row.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.CabType

  Public Class CacheExpiry

    ''' <summary>
    ''' API.Save calls this after every save attempt, failed or not.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      RENNONOR.DataLayer.CabType.CacheItemList.Clear()
      ' The other silos' lists are dropped in full, including items unrelated to the changed cab
      ' type.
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
      RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' API.Delete calls this after every delete attempt; it clears exactly the same lists as
    ''' ExpireSaveRelatedCache.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

      RENNONOR.DataLayer.CabType.CacheItemList.Clear()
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
      RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
