' Empties the cached result lists of a long run of data-layer objects, covering clients, jobs,
' products, purchase orders, quotes, stock, timesheets, user permissions and scheduling, so that
' later reads of any of them are not served from entries cached before the process ran. The one
' shared method takes no input and returns nothing. Besides the clears, it raises a shared flag
' that asks for menu counts to be refreshed. No clear depends on an earlier one, so their order
' matters only if one throws: in that case every later list keeps its contents.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_UnlockAccount
    Public Class CacheExpiry
        ''' <summary>
        ''' Every list is cleared unconditionally, with no check of which records actually changed,
        ''' so lists unrelated to the account in question lose their cached entries as well.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' This sits between the action-count and action-list clears and only sets the shared
            ' flag to True, so code that reads IsRefreshMenuCount sees a refresh pending. If any
            ' clear above it throws, the flag is never raised.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.Product.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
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
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

            'Permissions Stored Procedure
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            ' The user-state lists for two-factor, verification and password-reset status are
            ' emptied together with the user and permission lists, so none of them can still
            ' return a cached status from before this process.
            RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            ' The inactive and missing SQL user lists and the unauthorised-session list are
            ' cleared here too, so account-related lists beyond the per-user ones are emptied as
            ' well.
            RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()

            'SystemManager Stored Procedures
            RENNONOR.DataLayer.Config.CacheItemList.Clear()
            ' The scheduler and configuration lists are cleared last, so if an earlier clear
            ' throws, these are among the lists left holding their old entries.
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
