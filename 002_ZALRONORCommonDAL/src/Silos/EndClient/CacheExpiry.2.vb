' Two shared routines invalidate cached data-layer results after an end client changes, each by
' calling Clear on a fixed sequence of CacheItemList members reached through
' ZALRONOR.Common.Helpers.RENNONOR.DataLayer. The class holds no state of its own, and callers
' pick the routine that matches the operation: one after a save, one after a delete. The delete
' routine covers every list the save routine does, plus further entries for products, stock
' movements, purchase order lines, stocktakes and supplier products. The calls run one after
' another with no guard, so an exception from one Clear leaves every list after it uncleared.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Silos.Job_SimpleList
Imports ZALRONOR.Common.DAL.Silos.Job_ByPurchaseOrder
Imports ZALRONOR.Common.DAL.Silos.Job

Namespace Silos.EndClient

''' <summary>
''' Has only Shared members, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry

 
    ''' <summary>
    ''' Clears 21 lists: the end client's own, then job, production list, quote, stock allocation
    ''' availability and timesheet entries. Every list here also appears in
    ''' ExpireDeleteRelatedCache, so keep the two routines in step when adding an entry.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
		
		 ' Each line follows the same pattern for one DataLayer entry, listed by name, so this
		 ' routine can be compared line by line with ExpireDeleteRelatedCache.
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.EndClient.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear() 
		 ' Job_CostSummary is cleared here, but Job_Cost is cleared only by the delete routine.
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear() 
	End Sub

	''' <summary>
	''' Clears 47 lists: the 21 from ExpireSaveRelatedCache plus 26 more. The extra entries cover
	''' Job_Cost, job product requirements and totals, stock movements and current stock, products,
	''' purchase order lines, stock allocation, stocktake and supplier product entries.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.EndClient.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear() 
		 ' The Movement entries through Movement_CurrentTotalStock are cleared only by this
		 ' routine and never after a save, as are the product and purchase order entries below.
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
		 ' PurchaseOrderCreditLine and all seven PurchaseOrderLine views are emptied together
		 ' here.
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear() 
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
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear() 
		 ' StocktakeItem, its totals and the SupplierProduct lists are also cleared only on
		 ' delete.
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear() 
		 ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear() 
	End Sub
	
End Class
End Namespace
