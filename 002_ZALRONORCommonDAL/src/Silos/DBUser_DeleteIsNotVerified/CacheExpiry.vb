' Empties the in-memory caches of many data-layer APIs, so their next reads go back to the
' database instead of returning results from before the process ran. ExpireProcessRelatedCache is
' called from the inner Finally of the delete process's Execute, so it runs whether that procedure
' succeeded or failed. Each statement clears one API's CacheItemList on the shared DataLayer
' object. One statement instead raises a menu-count refresh flag. The list includes
' DBUser_IsAllPasswordResetEmailPending, whose Get finds an empty list after this and queries
' again.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_DeleteIsNotVerified
    Public Class CacheExpiry

        ''' <summary>
        ''' Shared, so callers need no instance. The With block reads DataLayer once, and each
        ''' statement then reaches one member of it. The clears run one after another on the calling
        ''' thread.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            With ZALRONOR.Common.Helpers.RENNONOR.DataLayer
                ' Each cleared list leaves that API's CacheExists returning False for every ID,
                ' and its next read has no cached item to reuse.
                .Client.CacheItemList.Clear()
                .Client_List.CacheItemList.Clear()
                .Client_SimpleList.CacheItemList.Clear()
                .CommType_ByPurchaseOrder.CacheItemList.Clear()
                .ContactLog.CacheItemList.Clear()
                .ContactLog_ActionCount.CacheItemList.Clear()
                ' Sets IsRefreshMenuCount to True unconditionally on every call, next to the
                ' contact-log action count clearing; nothing here sets it back.
                ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
                .ContactLog_ActionList.CacheItemList.Clear()
                .Job.CacheItemList.Clear()
                .Job_ByPurchaseOrder.CacheItemList.Clear()
                .Job_CostSummary.CacheItemList.Clear()
                .Job_Editor.CacheItemList.Clear()
                .Job_List.CacheItemList.Clear()
                .Job_SimpleList.CacheItemList.Clear()
                .JobProduct.CacheItemList.Clear()
                .JobProduct_StockRequiredList.CacheItemList.Clear()
                .JobProduct_Total.CacheItemList.Clear()
                .JobProductItem.CacheItemList.Clear()
                .Movement.CacheItemList.Clear()
                .Movement_CurrentStockReq.CacheItemList.Clear()
                .Product.CacheItemList.Clear()
                .Product_List.CacheItemList.Clear()
                .Product_SimpleList.CacheItemList.Clear()
                .ProductionList.CacheItemList.Clear()
                .ProductionList_List.CacheItemList.Clear()
                .ProductionListItem.CacheItemList.Clear()
                .ProductionListItem_ReturnToStock.CacheItemList.Clear()
                .ProductOption.CacheItemList.Clear()
                .ProductSelectionItem.CacheItemList.Clear()
                .PurchaseOrder.CacheItemList.Clear()
                .PurchaseOrder_List.CacheItemList.Clear()
                .PurchaseOrder_RecipientList.CacheItemList.Clear()
                .PurchaseOrderCreditLine.CacheItemList.Clear()
                .PurchaseOrderLine.CacheItemList.Clear()
                .PurchaseOrderLine_Analysis.CacheItemList.Clear()
                .PurchaseOrderLine_Delivery.CacheItemList.Clear()
                .PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
                .PurchaseOrderLine_GridList.CacheItemList.Clear()
                .PurchaseOrderLine_List.CacheItemList.Clear()
                .PurchaseOrderLine_Search.CacheItemList.Clear()
                .Quote.CacheItemList.Clear()
                .Quote_Editor.CacheItemList.Clear()
                .Quote_List.CacheItemList.Clear()
                .Quote_Report.CacheItemList.Clear()
                .Quote_Search.CacheItemList.Clear()
                .StockAllocation_Available.CacheItemList.Clear()
                .StockAllocation_Available_List.CacheItemList.Clear()
                .StockTake.CacheItemList.Clear()
                .StockTake_List.CacheItemList.Clear()
                .StocktakeItem.CacheItemList.Clear()
                .StocktakeItem_Totals.CacheItemList.Clear()
                .SupplierProduct.CacheItemList.Clear()
                .SupplierProduct_SimpleList.CacheItemList.Clear()
                .Timesheet.CacheItemList.Clear()
                ' From here on the lists belong to user and permission APIs, including the
                ' pending-email checks that deleting users can change.
                .DBUser.CacheItemList.Clear()
                .DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
                .DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
                .DBUser_IsVerifyEmailPending.CacheItemList.Clear()
                .DBUser_List.CacheItemList.Clear()
                .DBUser_SimpleList.CacheItemList.Clear()
                .DBUser_SQLServerList.CacheItemList.Clear()
                .DBUserPermission.CacheItemList.Clear()
                .DBUserRoleSecurity.CacheItemList.Clear()
                .DBUserRoleSecurity_List.CacheItemList.Clear()
                .Permissions.CacheItemList.Clear()
                .Permissions_Web.CacheItemList.Clear()
                .SQLUser_Invalid.CacheItemList.Clear()
                .SQLUser_Missing.CacheItemList.Clear()
                .UnauthorisedSession.CacheItemList.Clear()
                .DBScheduleJob.CacheItemList.Clear()
                .WebsiteAction.CacheItemList.Clear()
            End With
        End Sub

    End Class
End Namespace
