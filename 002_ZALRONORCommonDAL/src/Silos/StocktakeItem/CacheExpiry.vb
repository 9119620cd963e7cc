Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.StocktakeItem

  ' This class is called from our data writes to signal that a change has been made,
  ' and that the given caches (if any) that depend upon this table should be expired.
  ' THIS CLASS GETS CHANGED EVERY TIME YOU GENERATE-- DO NOT MODIFY IN PLACE OR IT WILL BE OVERWRITTEN

  Public Class CacheExpiry

    ''' <summary>
    ''' Called from Save's Finally, so every save attempt empties the stock count, list, item and
    ''' totals caches. Their next Get reloads from the database.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
