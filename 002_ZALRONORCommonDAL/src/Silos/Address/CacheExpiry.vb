' Empties cached query results after an Address record is saved, so later reads go back to the
' database instead of serving stale rows. The single shared method clears the Address silo's cache
' first and then, one by one, the cache of every other silo named in its body. It returns nothing
' and keeps no state of its own. Silos.Address_DeleteOrphans.CacheExpiry.ExpireProcessRelatedCache
' clears the same set of silos, so a silo added to or removed from one list needs the same change
' in the other.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Address
Public Class CacheExpiry

#Region "Public Shared Methods"

    ''' <summary>
    ''' Takes no arguments and clears caches unconditionally. It does not look at which address
    ''' changed, so every cached entry in these silos is dropped, not just the entries that refer to
    ''' the saved row.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' The Address silo's own cache is cleared first, ahead of the silos that hold data drawn
        ' from it.
        RENNONOR.DataLayer.Address.CacheItemList.Clear()

        '// Call cache expiry for all relationships to this table

        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        ' List and simple-list variants keep their own CacheItemList, separate from the base silo,
        ' so each variant needs its own Clear call.
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Contact.CacheItemList.Clear()
        RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.Job.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        RENNONOR.DataLayer.Location.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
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
        RENNONOR.DataLayer.Quote.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        ' Timesheet is the last cache cleared. A silo missing from this sequence keeps its entries
        ' after an address save.
        RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

#End Region

End Class
End Namespace
