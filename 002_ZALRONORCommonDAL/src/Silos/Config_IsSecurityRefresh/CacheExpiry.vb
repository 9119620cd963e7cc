' Clears the cached item lists of many other data-layer silos after the security-refresh process
' runs, so their next reads go back to the database rather than returning earlier rows.
' ExpireProcessRelatedCache is shared and touches only those lists and one flag. It is called from
' the Finally block of the Config_IsSecurityRefresh Execute, so it runs after every attempt,
' whether that attempt succeeded or not.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Config_IsSecurityRefresh

  Public Class CacheExpiry

    ''' <summary>
    ''' Each Clear empties a list in place, and items added later by those silos' own loaders start
    ''' fresh. The list spans purchase orders, quotes, contact logs, users and permissions,
    ''' two-factor and session data, configuration and scheduling. A new silo whose data depends on
    ''' this process needs its own Clear added here.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
      RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ' Only a flag is set here; the menu count is recomputed wherever IsRefreshMenuCount is read.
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
      RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
      RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
      RENNONOR.DataLayer.TwoFactorDevice.CacheItemList.Clear()
      RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
      RENNONOR.DataLayer.Config.CacheItemList.Clear()
      RENNONOR.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
      RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
      RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
      RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
      RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
