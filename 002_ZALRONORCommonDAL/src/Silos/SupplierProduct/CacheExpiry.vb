' Empties the cached result lists of supplier products and a fixed set of related data-layer
' types, including job products and costs, stock movements and allocations, products, production
' items, purchase order lines and credits, and stocktake items. Each of the two shared methods
' calls Clear on the CacheItemList of every listed RENNONOR.DataLayer type, one after another. The
' class keeps no state of its own, and the clears do not depend on one another.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Namespace Silos.SupplierProduct
''' <summary>
''' Has only shared members and is used without an instance; because each CacheItemList is reached
''' through its type name, a clear here affects every later reader of that list in the process.
''' </summary>
Public Class CacheExpiry

#Region "Methods"

    ''' <summary>
    ''' Empties 32 cache lists, from Job_Cost through SupplierProduct_SimpleList. No error is
    ''' caught, so if one Clear throws, the lists after it stay filled. The delete method repeats
    ''' this same list rather than calling this one, so a type added here must also be added there.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Product.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Runs exactly the same 32 clears as ExpireSaveRelatedCache, in the same order. It holds its
    ''' own copy of the list, so keep the two in step when either changes.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Product.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
    End Sub

#End Region

End Class
End Namespace
