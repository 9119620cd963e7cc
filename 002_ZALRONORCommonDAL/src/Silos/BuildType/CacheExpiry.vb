' Empties the data layer's in-memory caches after a BuildType write, so later Get calls query the
' database again instead of serving stale tables. Both routines clear the same 21 caches:
' BuildType itself and the Job, Quote, ProductionList, StockAllocation and Timesheet silos.
' API.Save calls the save routine and API.Delete calls the delete routine from their Finally
' blocks, so clearing happens whatever the outcome of the procedure.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.BuildType
  Public Class CacheExpiry

    ''' <summary>
    ''' Each listed cache is cleared outright, not just the entries for the saved row, so a single
    ''' save discards every cached table in these silos.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ' Clearing the BuildType cache itself drops cached lists that would still show the old name
      ' or IsActive flag.
      RENNONOR.DataLayer.BuildType.CacheItemList.Clear()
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
    ''' This holds the same list as ExpireSaveRelatedCache; a cache added to only one of the two
    ''' routines is not cleared by the other.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      RENNONOR.DataLayer.BuildType.CacheItemList.Clear()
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
