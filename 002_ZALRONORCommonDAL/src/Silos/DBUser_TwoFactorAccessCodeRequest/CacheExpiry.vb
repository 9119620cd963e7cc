' Empties the cached item lists of a long run of data-layer silos and raises the menu-count
' refresh flag. The request API's Execute calls it in its Finally after every run of the proc,
' successful or not. Each Clear drops every entry of that silo, not only the ones tied to the user
' id passed in, so nothing cached before the proc ran is served afterwards from these lists. The
' method takes no input and returns nothing.
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_TwoFactorAccessCodeRequest
Public Class CacheExpiry

#Region " Methods "

    ''' <summary>
    ''' Expire all caches effected by this proc
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireProcessRelatedCache()

        'Expire all caches effected by this proc
        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        ' The list and simple-list forms of a silo each have their own CacheItemList, so each one
        ' needs its own clear.
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' This is a flag rather than a list, and it is set on every run next to the contact-log
        ' action count clear.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        ' Job and job-product caches, including the cost summary, totals and stock-required views.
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
        ' Product caches. Any silo left out of this method keeps returning entries cached before
        ' the proc ran, so a new silo that depends on this data needs a line here.
        RENNONOR.DataLayer.Product.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
        ' Purchase-order header and line caches, down to the analysis, delivery and search views.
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
        ' Quote caches, including the report and search forms.
        RENNONOR.DataLayer.Quote.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
        RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
        ' Stock allocation and stocktake caches, along with the stocktake item totals.
        RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        ' User caches, including the three pending-email lookups.
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        ' Permission caches, both the plain and the web form.
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
        ' SQL-user checks and unauthorised sessions are cleared too, so the next read of them
        ' starts from an empty list.
        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        ' Scheduled-job and website-action caches end the run. No clear in this method depends on
        ' the result of another, so their order carries no meaning.
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
    End Sub

#End Region

End Class
End Namespace
