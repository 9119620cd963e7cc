' Clears the cached item lists of six data layer silos, this one included, after a job product
' item is saved or deleted.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.JobProductItem
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()

            ' Called from Save's Finally, so it also runs after failed saves.
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Clears the same six lists, in the same order, as ExpireSaveRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
