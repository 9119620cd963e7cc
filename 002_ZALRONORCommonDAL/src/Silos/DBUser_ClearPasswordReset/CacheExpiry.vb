Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_ClearPasswordReset
    ''' <summary>
    ''' Cache invalidation for the password-reset clearing process.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties each listed DataLayer cache so later reads find nothing cached and query again.
        ''' It is Shared, so no API instance is needed. Any cache whose data this process can change
        ''' must have its own line here; caches not listed keep serving old rows.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' The clears run one after another with no Try block. If any Clear call throws, the
            ' exception leaves the method at once, and every cache below that line keeps its
            ' entries until something else empties it.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            ' From Client down to Timesheet the caches are listed in name order. When adding a
            ' line, keeping that order makes a duplicate or a missing entry easy to spot, since
            ' each cache needs exactly one line.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Also flags the menu count for refresh. This is the only change in the method that is
            ' not a cache clear.
            ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' The menu-count flag above is set after only six clears. A throw in one of those six
            ' leaves the flag unset. A throw from this line on leaves it True while up to 64
            ' caches from here down were never emptied.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            ' Each Job view here (cost summary, editor, list, simple list) has its own list,
            ' separate from the base Job cache. Emptying Job alone would leave these views serving
            ' old rows, so each one gets its own line.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            ' JobProduct and its stock-required and total views are cleared together with
            ' JobProductItem. Any of them left out keeps its cached rows while the others query
            ' again.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            ' Movement and its current stock requirement view are separate caches, so both are
            ' listed.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            ' The ProductionList group includes the return-to-stock view of ProductionListItem as
            ' a distinct cache of its own.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
            ' Eleven purchase order caches follow, from PurchaseOrder through
            ' PurchaseOrderLine_Search. A new purchase order view added to DataLayer stays cached
            ' through this process unless a line for it is added here.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            ' The quote caches cover the base record, editor, list, report and search views, each
            ' cleared on its own.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            ' Visual Basic names are not case-sensitive, so the StockTake and Stocktake spellings
            ' below differ only in how they read. What tells these caches apart is their suffixes.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            ' The user and security caches start here. Within this method nothing is read between
            ' clears, so when no call throws, the order among them does not change the end state.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            ' The DBUser caches for pending password-reset, two-factor and verification emails are
            ' among those cleared.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            ' Permission and role-security caches come next. Web permissions have a cache separate
            ' from Permissions, so both lines are needed.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            ' The invalid and missing SQL user caches are cleared separately, followed by the
            ' unauthorised session cache.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()

            ' DBUserRole_MissingSQLRole is not cleared here, so its cached rows live until their
            ' own expiry.
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()

            'Start non standard not table bound caches
            ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
