Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrder_ReOpen

  ''' <summary>
  ''' Clears the cached data that reopening a purchase order can leave stale.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Every list is emptied whole, not only the entries for one order, so the next read of any of
    ''' these goes back to the database.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ' The lists are emptied one after another with no lock and no try/catch, so a reader running
      ' meanwhile can see some lists already empty and others not yet, and if one Clear throws,
      ' every list after it keeps its old entries. If this runs before the reopen is saved, a read
      ' in between can refill a list with the old state.
      Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      ' Unlike the PurchaseOrder_Sent expiry, this set also clears the job, job product item,
      ' total stock, production list and timesheet caches.
      Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
      ' The job lists go together with the Job list cleared just above, so no job view keeps data
      ' from before the reopen while the others reload.
      Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
      ' The stock movement and current stock total lists are emptied as well as the job product
      ' stock lists above, so both sides of a stock figure reload together.
      Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
      ' The purchase order list and all its views, lines, credit lines and deliveries are cleared,
      ' since any of them can still show the order as it was before the reopen.
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      ' Only the lists named in this method are cleared, so a new cached list that a reopen can
      ' make stale needs its own line here.
      Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
