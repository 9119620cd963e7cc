' Empties the in-memory cache lists of a broad set of RENNONOR.DataLayer entities so that later
' reads fetch fresh data. One routine runs after a save and one after a delete. Neither takes
' arguments or checks state, so each can be called at any time and repeated calls do nothing more.
' The delete routine clears every list the save routine clears, in the same order. It also clears
' ContactLog_ActionCount and sets RENNONOR.IsRefreshMenuCount to True, which the save routine does
' not do.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Contact
''' <summary>
''' Holds no state of its own; its two shared routines act only on shared cache lists and one shared
''' flag owned by RENNONOR.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Clears 43 cache lists after a save. The set covers clients, contacts, contact logs, jobs and
  ''' job products, movements, production lists, purchase orders and their lines, quotes, stock
  ''' allocation, suppliers and timesheets. So any cached view that could include the saved values
  ''' is rebuilt on its next read.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()

    RENNONOR.DataLayer.Client.CacheItemList.Clear()
    RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
    ' Besides the Contact list itself, the contact simple list and both contact log lists below
    ' are cleared too.
    RENNONOR.DataLayer.Contact.CacheItemList.Clear()
    RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
    RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
    ' Every job view is cleared: the base list plus the purchase-order, cost summary, editor, list
    ' and simple list variants.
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
    ' The purchase order header, list and recipient caches and each purchase order line view are
    ' all dropped together.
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
    ' The stock allocation caches are cleared along with the order, job and production caches
    ' above.
    RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
    RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
    RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
    ' Timesheet is the last list cleared in both routines, so the two lists stay in step for
    ' anyone adding an entity.
    RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Clears the same 43 lists as ExpireSaveRelatedCache, plus ContactLog_ActionCount, for 44 in
  ''' all, and raises the menu count refresh flag.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    RENNONOR.DataLayer.Client.CacheItemList.Clear()
    RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
    RENNONOR.DataLayer.Contact.CacheItemList.Clear()
    RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
    ' The action count cache is cleared only on delete; a save leaves cached action counts in
    ' place.
    RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
    ' Sets the shared RENNONOR flag right after the action count cache is emptied; this routine
    ' only sets the flag and never resets it.
    RENNONOR.IsRefreshMenuCount = True
    RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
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
    RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
  End Sub

End Class
End Namespace
