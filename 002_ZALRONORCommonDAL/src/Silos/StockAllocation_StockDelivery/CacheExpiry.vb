' Empties the cache lists of 36 silos held on RENNONOR.DataLayer, covering jobs, job products,
' movements, production lists, purchase orders and their lines, stock allocation and timesheets.
' The StockDelivery API calls it from its Finally block after each run, so every listed cache is
' dropped whether the procedure succeeded or failed.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.StockAllocation_StockDelivery
 Public Class CacheExpiry

  ''' <summary>
  ''' The method is Shared, so callers need no instance. Each line clears one silo's list on its
  ''' own, and a silo not listed here keeps its cached entries after a delivery run.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
   RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
   RENNONOR.DataLayer.Job.CacheItemList.Clear()
   RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
   RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
   RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
   RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
   RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
   RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
   RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
   RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
   RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
   RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
   RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
   RENNONOR.DataLayer.Movement.CacheItemList.Clear()
   RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
   RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
   RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
   RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
   RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
   RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
   ' The twelve purchase-order and order-line silos are cleared here as one block.
   RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
   RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
   ' The three StockAllocation silos are cleared as well, so none of their earlier entries survive
   ' a delivery run.
   RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
   RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
   RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
   RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
  End Sub

 End Class
End Namespace
