Namespace Silos.EndClient
''' <summary>
''' Has only shared methods and no fields, so it keeps no state of its own; each call acts directly
''' on the shared cache lists it names.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Clears the listed caches in order with no error handling, so if one Clear call throws, every
  ''' list after it keeps its entries and the exception reaches the caller.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    ' The end client's own cached lists and the lookups related to it (merged from CacheExpiry.2.vb).
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.EndClient.CacheItemList.Clear()
    ' Job caches follow; a new cache that holds data tied to an end client needs its own Clear
    ' call in this list, or a save will not empty it.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
    ' Production list caches, including the return-to-stock item list.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
    ' Quote caches, covering the editor, list, report and search forms.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
    ' Available stock allocation lists; the full StockAllocation cache is cleared only on delete.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Clears every cache the save path clears and then more, so a save leaves the caches below
  ''' untouched while a delete empties them as well.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    ' Delete follows the same rule as save, so the two cannot drift apart.
    ExpireSaveRelatedCache()
    ' A delete also clears the job cost, stock, product, purchase order line, stocktake and
    ' supplier product caches (merged from CacheExpiry.2.vb).
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
    ' Job product requirement and total caches.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
    ' Movement caches, covering the current stock and total stock views.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
    ' Product caches, including options and selection items.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
    ' Purchase order credit line and line caches, covering analysis, delivery, grid, list and
    ' search.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
    ' Stock allocation and stocktake item caches.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
    ' Supplier product caches come last, so a throw in any earlier Clear, including one inside the
    ' save step, leaves them filled.
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
    ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
  End Sub

End Class
End Namespace
