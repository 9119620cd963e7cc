' Empties the in-memory cache lists of the listed data-layer silos, and is called after a process
' procedure such as the password reset request silo's Execute. Later reads then cannot be served
' from entries cached before the process changed data. ExpireProcessRelatedCache is a single
' shared method with no parameters or state of its own: it calls Clear on each silo's
' CacheItemList in turn and also sets one menu-count flag. Every silo is reached through
' RENNONOR.DataLayer, so each must already exist there when this runs. The steps do not depend on
' one another, but if one throws, the lists after it are not cleared.
Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_PasswordResetRequest

    ''' <summary>
    ''' Expire data in silo cache(s) when a procedure alters the data stored in the silo.
    ''' ExpireProcessRelatedCache is executed after a process is called in any silo.
    ''' </summary>
    Public Class CacheExpiry
#Disable Warning IDE1006 'Naming Styles

        ''' <summary>
        ''' Generic method that expires the cache of all the silos.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' These lines clear the client and communication-type silos. Each Clear drops every
            ' cached entry of that silo, whatever ids the process touched, so expiry works per
            ' whole silo and never per key.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' Contact log silos. The action count list is cleared immediately before the
            ' menu-count flag is set.
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' The only step that is not a Clear: it sets a flag on RENNONOR so the menu count is
            ' marked for refresh alongside the emptied action count cache.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            ' Job and job product silos, including their list, editor and total views. Each view
            ' keeps its own cache list, so each needs its own Clear.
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
            ' Movement, product and production list silos. Adding a new silo view means adding a
            ' line here as well; a view left out keeps serving entries cached before the process
            ' ran.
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
            ' Purchase order silos, covering headers, credit lines, lines and their delivery,
            ' analysis, grid, list and search views, each cleared separately.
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
            ' Quote, stock allocation, stocktake, supplier product and timesheet silos, cleared in
            ' the same whole-list way.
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
            ' User, permission, device and session silos are emptied the same way as the
            ' business-data silos, with no distinction made by which procedure ran.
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
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            RENNONOR.DataLayer.TwoFactorDevice.CacheItemList.Clear()
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' Configuration, scheduler, error log and website action silos close the sequence. The
            ' method returns nothing and logs nothing, so a caller cannot tell which lists held
            ' entries.
            RENNONOR.DataLayer.Config.CacheItemList.Clear()
            RENNONOR.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub

#Enable Warning IDE1006 ' Naming Styles
    End Class

End Namespace
