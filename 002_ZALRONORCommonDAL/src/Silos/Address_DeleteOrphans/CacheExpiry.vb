' Clears cached query results after the Address_DeleteOrphans process runs, so rows it removed are
' not served from memory. API.Execute calls ExpireProcessRelatedCache from its Finally block, so
' the clearing happens whether the stored procedure succeeded or threw. The method empties the
' Address silo's cache and then the cache of each silo named in its body, keeping no state of its
' own. Its list of silos matches Silos.Address.CacheExpiry.ExpireSaveRelatedCache entry for entry,
' so a change to either list must be made in both.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Silos.Address

Namespace Silos.Address_DeleteOrphans
''' <summary>
''' Process class Address_DeleteOrphans  'usp_ProcessAddress_DeleteOrphans'.
''' </summary>
''' <remarks>May expire cache based on logic in usp_ProcessAddress_DeleteOrphans. If the process creates a silo cache set, it can also be updated if that logic is known.</remarks>
Public Class CacheExpiry

#Region "Public Shared Methods"

    ''' <summary>
    ''' Clears whole caches rather than single entries, because the procedure runs without
    ''' parameters and this code never learns which addresses were deleted.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Address itself is cleared before the silos that draw on it.
        RENNONOR.DataLayer.Address.CacheItemList.Clear()

        '// Call cache expiry for all relationships to Address

        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        ' Each list, simple-list, editor or search variant holds a CacheItemList separate from its
        ' base silo, so each one needs its own Clear call.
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
        ' Purchase order lines have six derived views besides the base silo, and all seven caches
        ' are cleared here.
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
        ' Timesheet is the final cache cleared. Any silo left out of this sequence keeps serving
        ' its old entries after the process runs.
        RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

#End Region

End Class
End Namespace
