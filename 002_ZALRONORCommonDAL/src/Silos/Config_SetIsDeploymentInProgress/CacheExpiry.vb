' Clears the in-memory cache lists of a fixed set of data-layer objects in one unconditional pass.
' The objects cover contact logs, movements, purchase orders and their lines, quotes, website
' actions, database users and permissions, SQL user checks, unauthorised sessions, config and
' schedules. It also raises the menu-count refresh flag. After a list is cleared, the next lookup
' through that object finds no cached item and queries the database again, as ContactLog.API.Get
' does. The clears are independent, so their order does not matter.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Config_SetIsDeploymentInProgress
Public Class CacheExpiry

  ''' <summary>
  ''' Takes no input and cannot skip any entry, so every listed cache is emptied on each call, even
  ''' one that is already empty.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
    RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
    RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
    ' The flag is raised between the ContactLog action-count and action-list clears, the same
    ' placement ContactLog.CacheExpiry uses. It is only ever set here, never reset.
    RENNONOR.IsRefreshMenuCount = True
    RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement.CacheItemList.Clear()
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
    RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
    RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
    RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
    RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
    RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
    RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
    RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
    RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
    RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
    RENNONOR.DataLayer.Config.CacheItemList.Clear()
    RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
    RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
    RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()

  End Sub

End Class
End Namespace
