' Clears the cached results of many data silos once a Location has been saved, so that their next
' reads go back to the database instead of returning rows from before the save. Location's own
' API.Save calls ExpireSaveRelatedCache from its Finally block, so the clearing happens after a
' save that succeeded and also after one that failed. Each line empties the CacheItemList of one
' silo held on the shared RENNONOR.DataLayer. Once a list is empty, a Get on that silo finds no
' cached match and runs its stored procedure again, as Location's API.Get does.
Imports ZALRONOR.Common.DAL.Helpers
Namespace Silos.Location
    Public Class CacheExpiry
        ''' <summary>
        ''' Only the lists are emptied. CacheItem objects already handed back to callers keep their
        ''' MasterData, so any data a caller still holds from before the save stays as it was until
        ''' that caller asks for it again.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' These silos are the ones reached through RENNONOR.DataLayer, so clearing them
            ' affects every caller that uses that data layer, not just the caller that saved.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            ' Location's own cache is cleared too, so a following Get for the same LocationID
            ' misses and calls usp_GetLocation again rather than returning the item cached before
            ' the save.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Location.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Location_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            ' A new silo whose results depend on location data needs a line here. Without it, that
            ' silo would keep returning rows cached before a Location save.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
