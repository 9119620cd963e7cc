' Clears the cached results of every data-layer silo whose data a batch price process can change.
' The listed silos cover jobs, job products, stock movements and current stock, products and
' product options, production lists, purchase order lines and credit lines, stock allocations,
' stocktake items, and supplier products. The batch price Execute calls this from its Finally, so
' the clearing happens after both successful and failed runs. Once a silo's list is empty, a Get
' on that silo, such as SupplierProduct_SimpleList's, finds no cached match and runs its procedure
' again.
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Helpers.Extensions

Namespace Silos.SupplierProduct_BatchPrice
Public Class CacheExpiry

  ''' <summary>
  ''' The method is Shared and takes no arguments, so every listed cache is cleared on each call,
  ''' whether or not the process changed any rows.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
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
    Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
    ' Clearing SupplierProduct_SimpleList here is the only expiry of that cache, because its own
    ' CacheExpiry class is empty.
    Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
    Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
  End Sub

End Class
End Namespace
