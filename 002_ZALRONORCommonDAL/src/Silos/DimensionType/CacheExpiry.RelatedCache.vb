' Two shared methods empty the cached result lists of twenty-one data-layer entries: DimensionType
' itself plus the job, quote, production list, stock allocation and timesheet entries. Both
' methods clear exactly the same lists in the same order, so a save and a delete have the same
' effect on cached data. Each Clear drops every cached item in that list.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DimensionType
Public Class CacheExpiry

  ''' <summary>
  ''' Clearing whole lists rather than single entries means no cached item survives a change,
  ''' whatever parameters it was loaded with.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()

    ' The entry's own cache is cleared along with the dependent ones; a list added to one method
    ' has to be added to the other to keep the two matching.
    RENNONOR.DataLayer.DimensionType.CacheItemList.Clear
    RENNONOR.DataLayer.Job.CacheItemList.Clear
    RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear
    RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear
    RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear
    RENNONOR.DataLayer.Job_List.CacheItemList.Clear
    RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear
    RENNONOR.DataLayer.JobProduct.CacheItemList.Clear
    RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionList.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear
    RENNONOR.DataLayer.Quote.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_List.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear
    RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear
    RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear
    RENNONOR.DataLayer.Timesheet.CacheItemList.Clear

  End Sub

  ''' <summary>
  ''' Same lists as the save path; there is no separate handling for deletes.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()

    RENNONOR.DataLayer.DimensionType.CacheItemList.Clear
    RENNONOR.DataLayer.Job.CacheItemList.Clear
    RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear
    RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear
    RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear
    RENNONOR.DataLayer.Job_List.CacheItemList.Clear
    RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear
    RENNONOR.DataLayer.JobProduct.CacheItemList.Clear
    RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionList.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear
    RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear
    RENNONOR.DataLayer.Quote.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_List.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear
    RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear
    RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear
    RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear
    RENNONOR.DataLayer.Timesheet.CacheItemList.Clear

  End Sub

End Class
End Namespace
