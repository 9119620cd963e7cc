Imports ZALRONOR.Common.Helpers

Namespace Silos.Client

  ''' <summary>
  ''' Clears every cached list whose rows carry client data (clients, contacts, jobs, quotes, purchase
  ''' orders, stock allocation and timesheets), so none serves rows from before a client save or delete.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Keep this list in step with ExpireDeleteRelatedCache; the two are identical.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ' Clearing a list drops every cached entry in it at once, whatever ID or filter that entry
      ' was loaded with. Nothing here catches errors, so if one Clear throws, the lists after it
      ' keep their entries and the exception leaves the caller. The ClientType silo's Save calls
      ' this from its Finally block, so that exception would replace the ProcResult it returns.
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      ' The lists are cleared in alphabetical order of their names. The order has no other
      ' meaning, but putting a new list in its alphabetical place keeps this method and
      ' ExpireDeleteRelatedCache easy to compare line by line.
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.Job.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
      RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
      ' The purchase order lists are cleared here along with the client and contact lists, because
      ' purchase order rows are among those the class summary names as carrying client data.
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      ' The Supplier lists are cleared too, although the class summary does not name suppliers.
      RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
      ' A list left out of this method keeps its entries after a client save, until something else
      ' removes them.
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clearing a list that is already empty leaves it empty. Running this right after
    ''' ExpireSaveRelatedCache, or twice in a row, therefore changes nothing more.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      ' The ClientType silo's Delete calls this, not ExpireSaveRelatedCache. A list added only to
      ' the other method would therefore keep its entries after a delete.
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.Job.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
      RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
      ' The unguarded calls behave as in ExpireSaveRelatedCache: an exception from any Clear skips
      ' the rest of the lists and leaves Delete's Finally block.
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
      RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
      RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
      ' Timesheet is last in both methods. Comparing the two endings is a quick check that neither
      ' method has gained or lost a list.
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
