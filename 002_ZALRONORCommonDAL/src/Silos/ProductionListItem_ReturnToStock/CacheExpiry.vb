' Drops cached query results that a production-list return-to-stock save can make stale. The list
' covers job, job product, movement, production list, stock allocation and timesheet data, as well
' as this silo's own cache. Each DataLayer member's CacheItemList is cleared, so the next Get on
' any of them queries the database again.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductionListItem_ReturnToStock
  Public Class CacheExpiry

    ''' <summary>
    ''' Called from the Finally block of Save, so it also runs after a failed save. Clearing whole
    ''' lists drops every entry in each cache, including results unrelated to the item that was
    ''' saved.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear
    End Sub
  End Class
End Namespace
