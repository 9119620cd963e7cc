' Empties the result caches of data-layer silos whose rows can change when a production list item
' is written or removed. API.Save calls the save variant and API.Delete the delete variant, both
' from Finally blocks, so clearing happens whatever the procedure's outcome.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductionListItem
Public Class CacheExpiry

    ''' <summary>
    ''' Clears twenty caches, reaching beyond production lists into job, job product, movement,
    ''' stock allocation and timesheet results.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.Job.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' A delete clears only the four production list caches, ProductionListItem included.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
    End Sub

End Class
End Namespace
