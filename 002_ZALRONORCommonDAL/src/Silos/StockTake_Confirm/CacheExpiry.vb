' Empties the caches that confirming a stock take can make stale: nine RENNONOR.DataLayer lists
' covering job product requirements, stock movements and stock takes, a superset of the five
' cleared on stock-take save or delete.
Imports ZALRONOR.Common.DAL.Helpers.Extensions
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockTake_Confirm
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
    RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear
    RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear
    RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear
    RENNONOR.DataLayer.Movement.CacheItemList.Clear
    RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear
    RENNONOR.DataLayer.StockTake.CacheItemList.Clear
    RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
    RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
    RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
  End Sub
End Class
End Namespace
