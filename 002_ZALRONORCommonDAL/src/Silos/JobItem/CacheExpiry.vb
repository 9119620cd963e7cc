Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.JobItem

  ''' <summary>
  ''' Called from the Finally blocks of Save and Delete.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Empties whole lists, not only entries for the changed job, so one save discards every cached
    ''' job, production, stock and timesheet result.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      ' Each Clear runs in turn with no error handling here, so if one throws, the lists after it
      ' in this method keep their entries; when this runs from a Finally block, that exception
      ' also replaces any exception already in flight.
      Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
      ' Clearing twice does no harm: after the method returns, all seventeen lists are empty
      ' whatever they held before, so a repeated save or delete leaves the same state.
      Common.Helpers.RENNONOR.DataLayer.JobItem.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
      ' Production lists, including the return-to-stock one, are emptied in the same pass as the
      ' job lists rather than entry by entry.
      Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
      ' Both stock allocation lists are cleared together, so after this call the single and list
      ' forms are both empty.
      Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' Clears the same seventeen lists as ExpireSaveRelatedCache. A list added to only one of these
    ''' is left stale by the other operation.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

      ' Statements follow the save method line for line, which makes it easy to check that the two
      ' sets of seventeen still match when one is edited.
      Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobItem.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobItem_Report.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      ' Timesheet sits outside the job, production and stock groups, so it is the entry most
      ' easily dropped when the two methods are compared.
      Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
