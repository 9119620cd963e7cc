' Empties the cached lists of the data types tied to stock locations, from job products and
' movements through products, purchase orders and stocktakes, so no entry stored in them before
' the call remains. There are two shared entry points, one named for saves and one for deletes,
' and both clear the same lists in the same order. The calls share no state apart from the lists
' themselves, so neither method depends on any earlier call.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.StockLocation
''' <summary>
''' Holds only shared methods and keeps no state of its own, so callers use it without creating an
''' instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears whole lists rather than removing matching entries, so every cached filter combination
    ''' of each listed type is dropped, whether or not it involved the saved stock location.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' None of the calls has error handling: if one Clear throws, the exception leaves the
        ' method and every list after it keeps its entries.
        Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        ' Location caches are emptied here as well; stock location rows carry a LOCATIONID column
        ' that links them to locations.
        Common.Helpers.RENNONOR.DataLayer.Location.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Location_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        ' Current stock, required stock and total stock figures go with the raw movement list, so
        ' no figure computed before the call stays cached.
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
        ' Purchase order and order line caches, including the search, grid and delivery views, are
        ' emptied too; a type added here also belongs in ExpireDeleteRelatedCache to keep the two
        ' methods in step.
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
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
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' Clears the same lists as ExpireSaveRelatedCache in the same order, so after a delete the
    ''' cache is left in the same empty state as after a save.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' As in the save path, an exception from any Clear stops the sequence and leaves the later
        ' lists populated.
        Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Location.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Location_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear()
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
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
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
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()

    End Sub
End Class
End Namespace
