' Empties a wide set of shared cache lists held under RENNONOR.DataLayer, covering clients,
' contact logs, jobs, stock movements, products, production lists, purchase orders, quotes,
' stocktakes, users, permissions, config and schedules. It also raises the menu-count refresh
' flag. The class keeps no state of its own, so each call has the same effect whatever came before
' it.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_PasswordResetRequired
''' <summary>
''' Holds only a shared member, so callers use it without making an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears the lists one by one in the written order and returns nothing. There is no Try block,
    ''' so if one Clear throws, the lists after it keep their entries and the exception reaches the
    ''' caller.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Client lists come first: the record, its full list and its simple list.
        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ' The contact log record and its action count are cleared before the flag below is set.
        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Only sets the flag to True and never resets it. Any reset is left to whatever reads
        ' IsRefreshMenuCount.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        ' Job caches include the editor, the cost summary and purchase-order views, as well as
        ' per-product totals and items.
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
        ' Movement and current stock-required lists are cleared next to the stock-allocation and
        ' stocktake lists further down.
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
        ' The purchase order group covers the order, its recipients, credit lines and every line
        ' view, such as analysis, delivery, grid, list and search.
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
        ' The user group includes DBUser_IsPasswordResetRequired, the list named after this
        ' namespace, together with the other user status lists and the permission lists.
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        ' Config and the scheduler lists are cleared last, so they are skipped if any earlier
        ' Clear throws.
        RENNONOR.DataLayer.Config.CacheItemList.Clear()
        RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
    End Sub
End Class
End Namespace
