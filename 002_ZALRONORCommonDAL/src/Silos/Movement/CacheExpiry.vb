' Clears the cached read results of the movement, current-stock-requirement and job-product
' lookups, so reads after a movement save go back to the database.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Movement

  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

      RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
      RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
      RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
