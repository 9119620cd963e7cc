' Empties the in-memory cached result lists of a broad set of data-layer silos in one call. These
' include clients, jobs, products, purchase orders, quotes, stock, users, permissions, config and
' schedules. The call also raises the menu-count refresh flag. The single shared method touches no
' database and returns nothing. Its only effect is that these lists hold no cached items
' afterwards, so later reads cannot be served from them.
Namespace Silos.DBUser_VerifyEmailSentDateTime

''' <summary>
''' Stateless holder for the shared expiry routine; it is never instantiated by the shown code, only
''' called through its shared method.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Clears are done one after another with no error handling. If any clear throws, the silos
  ''' listed after it keep their cached items and the exception reaches the caller. Adding a new
  ''' dependent silo means adding one more Clear line here.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    ' Client lists go first; the order of clears carries no dependency between silos, since each
    ' list is emptied on its own.
    Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()

    ' Set in the middle of the contact log clears rather than at the end. It is the one step here
    ' that does not clear a list: it marks menu counts for refresh, and code elsewhere reads the
    ' flag.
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

    ' Stock-related silos (movements, allocations, stock takes, supplier products) are grouped
    ' among the business data clears.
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

    ' User, permission and security silos are also cleared, so cached user state and access lists
    ' are dropped along with the business data.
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

    ' Configuration and scheduler caches are cleared last, so a call that completes leaves no
    ' cached config or schedule data in these silos.
    Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()

    Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()

  End Sub

End Class


End Namespace
