' Empties the cached lists of the data-layer silos whose data processing a sent purchase order can
' change, so later reads do not return entries cached before the change. API.Execute calls it in
' its Finally block after every run.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrder_Sent

  Public Class CacheExpiry

    ''' <summary>
    ''' Shared and stateless; it clears each whole list, not just entries for one purchase order, so
    ''' all cached rows of these silos are dropped.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
      ' Besides purchase order silos, job product, movement and stock allocation lists are also
      ' emptied.
      Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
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
    End Sub

  End Class

End Namespace
