Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Title
''' <summary>
''' Clears cached lists whenever titles change, so no listed cache keeps serving rows built before
''' the change.
''' </summary>
Public Class CacheExpiry

#Region " Methods "

  ''' <summary>
  ''' Call after a title save. It clears the same caches in the same order as
  ''' ExpireDeleteRelatedCache, so a cache added to one list belongs in the other too.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    ' Each Clear drops every entry of that type, whatever parameters it was cached under. The next
    ' read of each listed type must therefore be built again.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
    ' Entries run in alphabetical order of type name, and each list, search or editor variant of a
    ' type is cleared by its own call right after the base type, as Client_List and
    ' Client_SimpleList follow Client here. CacheExpiry itself holds no state. The caches it
    ' clears belong to the named types and are reached through those types by name, not through an
    ' instance, so no setup or instance is needed before calling.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
    ' CommType_ByPurchaseOrder sorts under C even though its name ends in _ByPurchaseOrder.
    ' Job_ByPurchaseOrder below does the same. Before adding a cache tied to purchase orders,
    ' search for both the PurchaseOrder prefix and the _ByPurchaseOrder suffix, so that no type is
    ' missed or cleared twice.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Contact.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
    ' Job has six caches, from Job through Job_SimpleList, and they come before JobProduct and
    ' JobProductItem. Each one is a separate call, so a new Job variant needs a line of its own
    ' here.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
    ' PurchaseOrder is the largest group here, with eleven calls from PurchaseOrder through
    ' PurchaseOrderLine_Search. Header, credit line and line caches are all cleared together,
    ' whichever of them the title change touched.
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
    ' Quote_Report is cleared along with the Quote editor, list and search caches. A report
    ' requested after the change is therefore built again, not served from before it.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
    ' Both stock allocation caches are cleared, the single and the list form, so neither one keeps
    ' showing availability from before the change.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
    ' No Try block surrounds these calls. If any Clear throws, the calls after it in this method
    ' do not run, so the caches listed later, Title's included, keep their entries. The exception
    ' then passes to whoever called ExpireSaveRelatedCache.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    ' Title's own cache is cleared as well, so the next title read does not return the rows from
    ' before the save.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Title.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Call after a title delete. Any cached list that could still hold the deleted title must appear
  ''' here and in ExpireSaveRelatedCache.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    ' The method takes no argument naming a title, so every call clears all of these caches
    ' whatever title changed. Calling it once after several deletes clears the same set as calling
    ' it after each one. The block below matches the save method entry for entry, with forty-one
    ' calls before Title's, so the two can be compared line by line after any edit.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Contact.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
    ' The ProductionList caches come in the same order as in the save method, with
    ' ProductionListItem_ReturnToStock last in the group.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
    ' The PurchaseOrderLine variants here are the same six as in the save method, so a line
    ' variant added there has to be added here at the same place.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
    ' The Supplier, Contact and Client caches are cleared on every delete as well, even though no
    ' title is passed in to show whether they held it.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
    ' As in the save method, an exception from any earlier Clear stops this one and the Title
    ' clear that follows, so those caches keep their entries.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    ' Title's own cache is cleared too, so a deleted title stops appearing in later title reads.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Title.CacheItemList.Clear()
  End Sub

#End Region

End Class
End Namespace
