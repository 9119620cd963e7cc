' Clears the cached query results held for a fixed set of data-layer caches covering jobs, stock
' movements, products, purchase order lines, stock allocation, stocktakes and supplier products.
' Two shared entry points exist, one named for saves and one for deletes, and both call Clear on
' the same 32 cache lists in the same order. Neither takes an argument, so each whole list is
' cleared, not only the entries for the record that changed. The class holds no state of its own;
' everything it touches lives in the lists reached through RENNONOR.DataLayer.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Product
''' <summary>
''' Has only shared members, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Runs the 32 Clear calls one after another with no lock around them. Another thread reading
    ''' between two calls can see some caches already cleared and others still filled. If one Clear
    ''' throws, every list after it in this sequence keeps its entries.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' The calls are grouped by area: job caches first, then movement and current-stock caches,
        ' product caches, purchase order line caches, and finally stock allocation, stocktake and
        ' supplier product caches. A cache added to one sub has to be added to the other as well,
        ' or saves and deletes will expire different sets.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        ' The movement and current-stock caches are cleared in the same pass as the product
        ' caches, so stock totals read afterwards are not served from entries cached before the
        ' write.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        ' All three product views are cleared: the single-product cache, the filtered list and the
        ' simple list. None of them is narrowed to one ProductID here.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
        ' All purchase order line views are dropped together, including credit lines, deliveries,
        ' analysis, grid and search results.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        ' Stock allocation, stocktake and supplier product caches close the sequence.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clears exactly the same 32 lists, in the same order, as ExpireSaveRelatedCache. The same
    ''' rules apply: there is no lock, and a throw part-way leaves the later lists filled.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
    End Sub


End Class
End Namespace
