Namespace Silos.DBUser_PasswordResetEmailSent
''' <summary>
''' Clears every cached record list that this process can leave stale, so the next read of each one
''' goes back to the database.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Whole lists are cleared rather than single entries, so it does not matter which rows
    ''' changed. Clearing an empty list does nothing, so repeat calls only cost extra reloads.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' Clients, jobs, products, purchase orders, quotes and stock are cleared along with users.
        ' Any new cached record type the procedure touches needs its own Clear here.
        Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Makes the menu counts re-read, pairing with the ContactLog_ActionCount clear just above.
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
        ' The reset flag lives on user rows, so the user lists and the reset-required list must
        ' drop their copies or screens would still show the old state.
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
        Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
    End Sub
End Class
End Namespace
