Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Movement_CalcIsCurrent
Public Class CacheExpiry

   ''' <summary>
   ''' Clear related cache objects
   ''' </summary>
   ''' <remarks>Proc execution highlights data changes relevant to any of the related cache object parameters, so they are cleared.</remarks>
   Public Shared Sub ExpireProcessRelatedCache()

      ' Each list is emptied so the next request for that data runs its procedure again rather
      ' than serving rows cached before the change.
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()

   End Sub


End Class
End Namespace
