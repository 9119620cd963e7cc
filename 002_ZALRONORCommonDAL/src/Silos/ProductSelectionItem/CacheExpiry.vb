' Clears cached query results that a product selection item change can make stale, so the next Get
' on each of those silos goes back to the database. Save calls ExpireSaveRelatedCache and Delete
' calls ExpireDeleteRelatedCache, both from a Finally block. Each passes the CacheItemList of
' fourteen silos reached through RENNONOR.DataLayer to Helpers.Extensions.Clear.
Namespace Silos.ProductSelectionItem

Public Class CacheExpiry
	''' <summary>
	''' Both lists are the same; keep them in step when a dependent cache is added. The
	''' ProductSelectionItem entry clears the list held by RENNONOR.DataLayer. A separately constructed
	''' API keeps its own list and is not cleared here.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList)
		' Includes this silo's own list, so a Get after a save does not reuse rows read before it.
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)
	End Sub

	''' <summary>
	''' Reached from the Finally in API.Delete, so it runs whether the delete succeeded or failed.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList)
		' As in the save list, this silo's own cache goes too, so deleted rows are not served from
		' memory afterwards.
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)
		Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)
	End Sub

End Class
End Namespace
