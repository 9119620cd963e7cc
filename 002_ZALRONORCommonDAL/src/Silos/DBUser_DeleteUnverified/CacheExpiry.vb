Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_DeleteUnverified
    ''' <summary>
    ''' Stateless shared helper called from procedure Finally blocks. It drops cached lookups so
    ''' later reads go back to the database.
    ''' </summary>
    Public Class CacheExpiry
        ' This class is the shared cache expiry for procedure calls made in the Silos
        ' NOTE: NO tracing or caching here

        ' ### CACHE EXPIRY - BEGIN
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each Clear drops every entry in that cache, not only the entries for the affected
            ' record. The next read of any of these lookups therefore reloads from the database.
            ' An exception from one Clear stops the clears that follow it.
            Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Set next to the action-count cache clear so the menu counts are refreshed along with
            ' the cleared counts.
            Helpers.RENNONOR.IsRefreshMenuCount = True
            Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
            ' User, permission and security caches are cleared as well, so a changed user state is
            ' not served from memory on later permission checks.
            Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
            Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' Clearing lists are kept together between the markers. A new cache that depends on
            ' processed data needs its Clear added here, or it keeps serving stale items.
            Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            ' ### CACHE EXPIRY - END

        End Sub

    End Class
End Namespace
