' Empties the in-memory stock-take and movement caches held on RENNONOR.DataLayer after a stock
' take changes, so later reads go back to the database. The save and delete paths clear the same
' five caches.
Imports ZALRONOR.Common.DAL.Helpers.Extensions
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockTake
Public Class CacheExpiry
  Public Shared Sub ExpireSaveRelatedCache()
    RENNONOR.DataLayer.Movement.CacheItemList.Clear
    RENNONOR.DataLayer.StockTake.CacheItemList.Clear
    RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
    RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
    RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
  End Sub

  Public Shared Sub ExpireDeleteRelatedCache()
    RENNONOR.DataLayer.Movement.CacheItemList.Clear
    RENNONOR.DataLayer.StockTake.CacheItemList.Clear
    RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
    RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
    RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
  End Sub
End Class
End Namespace
