Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.ProductionList
  ''' <summary>
  ''' Holds only a Shared method and no state, so callers use it through the class name and never
  ''' need an instance.
  ''' </summary>
  Public Class CacheExpiry
    ''' <summary>
    ''' Empties the cached job, job product, stock movement, production list, stock allocation and
    ''' timesheet lists. It does not clear the purchase order, Job_Cost, Movement_CurrentTotalStock,
    ''' StockAllocation or CommType_ByPurchaseOrder caches that the confirm expiry also clears.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      ' Each call empties a whole list rather than removing one record's entries, so after the
      ' method finishes none of the twenty lists cleared here holds any item.
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
      ' The job product lists, including the totals, required and stock-required variants, are
      ' emptied in the same call as the job lists above them.
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      ' Nothing is returned and no exception is caught, so if any earlier Clear throws, the lists
      ' after it, down to this timesheet list, keep their items.
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
