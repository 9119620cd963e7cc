' Empties a fixed set of data-layer caches in one shared call by handing each CacheItemList
' reached through RENNONOR.DataLayer to the Extensions.Clear helper in turn. The method takes no
' arguments and keeps no state of its own. Every call therefore clears the same lists in full, not
' the entries for one record. Besides the clears, it raises the shared IsRefreshMenuCount flag,
' which is the only other state it touches. The calls run strictly one after another with no error
' handling, so an exception from any Clear stops the remaining ones and reaches the caller.
Namespace Silos.DBUser_Disable
    Public Class CacheExpiry
        ''' <summary>
        ''' Shared, so callers run it without an instance. Because it has no parameters, it cannot
        ''' narrow the work to the record that changed, and every listed cache is emptied whole on
        ''' each call.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' The single, list and simple-list client views are separate CacheItemLists, so each
            ' needs its own Clear. Leaving one out would keep that view's entries while the others
            ' are emptied.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList)
            ' Purchase-order keyed communication types are cleared here beside the client entries,
            ' not with the purchase-order group further down. Nothing in this method makes one
            ' clear depend on another, so the position of a call does not change its effect.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList)
            ' The contact-log entry and its action count are cleared before the flag below is
            ' raised, and the action list after it.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList)
            ' Raised unconditionally on every call, right after the action-count cache is emptied.
            ' This method only ever sets it to True and never sets it back.
            ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList)
            ' The job caches cover the base entry, the purchase-order lookup, the cost summary,
            ' the editor, the list and the simple list. Each is its own list, so each takes its
            ' own Clear call.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList)
            ' Job product caches, including stock-required and total views, and their item entries
            ' are emptied together with the jobs above.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList)
            ' Stock movement and current stock requirement caches are emptied here, so both views
            ' are cleared in the same pass as the job product stock views.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList)
            ' Product caches in base, list and simple-list form.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList)
            ' Production list caches, including the return-to-stock view of production list items.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList)
            ' Product options and product selection items are cleared separately from the product
            ' entries above.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList)
            ' Purchase order header, list, recipient and credit-line caches.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)
            ' Purchase order line caches cover the analysis, delivery, delivery list, grid, list
            ' and search views. Each view is a separate list and is cleared on its own.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)
            ' Quote caches in base, editor, list, report and search form.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList)
            ' Available stock allocation caches, in single and list form.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList)
            ' Stock take caches plus their item entries and item totals.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)
            ' Supplier product caches, then the timesheet and website action caches.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList)
            ' User caches follow, starting with the base entry and the lists filtered by
            ' two-factor, verification and password-reset state.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList)
            ' Permission and role security caches. Permissions and web permissions are cleared a
            ' little further down, after login sessions.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList)
            ' Login session cache, cleared in the same pass as the user and permission caches.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.LoginSession.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList)
            ' SQL user caches for inactive and missing accounts, then unauthorised sessions.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList)
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList)
            ' Schedule-job entries are the last list cleared. Anything raised here ends the method
            ' with every earlier list already emptied.
            ZALRONOR.Common.DAL.Helpers.Extensions.Clear(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList)
        End Sub
    End Class
End Namespace
