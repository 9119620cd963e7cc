' Empties the in-memory result lists of many data-layer caches in one step: clients, contact logs,
' jobs, products, production lists, purchase orders, quotes, stock, timesheets, users,
' permissions, sessions and scheduled jobs. It also sets a flag asking for menu counts to be
' refreshed. All of this is one shared method with no parameters or return value, so callers
' cannot pick which caches go; a single call discards them all.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_DeleteUnverified
    ''' <summary>
    ''' Has no fields or state of its own and only touches shared members on RENNONOR, so it is
    ''' never instantiated and every call has the same effect.
    ''' </summary>
    Public Class CacheExpiry
        ' This class is the shared cache expiry for procedure calls made in the Silos
        ' NOTE: NO tracing or caching here

        ' ### CACHE EXPIRY - BEGIN
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each Clear empties a whole cached list rather than removing matching entries, so no
            ' earlier result in these lists survives, whatever ID or filter it was stored under.
            ' If any Clear throws, the lines after it do not run and those caches keep their
            ' items.
            Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' The menu-count flag is set between the ContactLog action-count and action-list
            ' clears, so it is marked for refresh along with them. It is a plain assignment, so
            ' repeated calls just leave it True.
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
            ' The stock-allocation and stocktake lists are emptied in the same call as movements
            ' and current stock requirements, so no cached stock figure in one of these lists
            ' outlives the others.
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
            ' User, permission, role-security, SQL-user and unauthorised-session caches are wiped
            ' as well, so a call discards cached permission and session lookups, not only user
            ' rows.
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
            Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' There are 68 Clear calls in total; a cached list without its own line here keeps
            ' whatever it held before this method ran.
            Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            ' ### CACHE EXPIRY - END

        End Sub

    End Class
End Namespace
