' Empties the cached result lists of a long, fixed set of RENNONOR data-layer entries, which cover
' clients, contact logs, jobs, products, stock, purchase orders, quotes, timesheets, users,
' permissions, sessions and scheduled jobs. It also raises the shared menu-count refresh flag. The
' class keeps no state of its own. All of its work is done on shared members reached through
' Common.Helpers.RENNONOR and its DataLayer. Callers run it after a process changes data, so that
' results cached before the change are no longer returned.
Namespace Silos.DBUser_PasswordResetEmailSent
''' <summary>
''' Holds a single shared method, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Each list is cleared in its own separate call, with no lock around the whole sequence. Code
    ''' reading the caches while this runs may therefore find some lists already empty and others
    ''' still full.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' Clearing starts with the client entries and then moves on to the contact log and job
        ' entries. Every list is emptied as a whole, not filtered by any id.
        Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' The flag is set here, among the contact log clears and right after the action-count list
        ' is emptied. It stays set until other code reads or resets it.
        Common.Helpers.RENNONOR.IsRefreshMenuCount = True
        Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
        ' The movement and stock-requirement lists are emptied along with the product lists below
        ' them.
        Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
        ' All purchase order lists are emptied here, from the header through its lines,
        ' deliveries, analysis and search results.
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
        ' The stock allocation and stock take lists are cleared next to the supplier product
        ' lists.
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
        ' The user, permission and role security lists are cleared here, including the per-state
        ' user lists such as the not-verified and password-reset-required ones.
        Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
        ' The SQL user, unauthorised session and scheduled job lists are the last to be emptied.
        Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
    End Sub
End Class
End Namespace
