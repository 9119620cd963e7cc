' Empties the caches of five data-layer silos after usp_ProcessMovement_PopulateCurrentStock runs.
' Execute calls it from its Finally block, so it runs whether or not the proc succeeded.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Movement_PopulateCurrentStock
Public Class CacheExpiry
	Public Shared Sub ExpireProcessRelatedCache()
		'--------------------------------------------------------------------------------
        ' Clear Silo caches
		'--------------------------------------------------------------------------------
		Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
		Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
		' With this list empty, the next Movement_CurrentTotalStock Get finds no match and reloads
		' from its proc.
		Common.Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
		Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
		Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
	End Sub
End Class
End Namespace
