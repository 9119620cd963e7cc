' Empties a fixed set of shared cache lists in one pass, in three blocks: purchase orders, quotes,
' contact logs and movements; then database users, permissions, two-factor devices and sessions;
' then config, schedules and website actions. Each call hands one list from RENNONOR.DataLayer to
' the generic DAL.Helpers.Extensions.Clear. The type argument is that silo's own CacheItem class,
' so the list and item types agree. Once a list is empty, the next Get on that silo finds no item
' with MasterData and goes back to SQL Server, as the API classes show. The only other effect is
' setting the menu-count refresh flag.
Namespace Silos.Overnight

    ''' <summary>
    ''' Overnight routine that empties the caches tied to processing, each through its shared list
    ''' on RENNONOR.DataLayer.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Shared and parameterless, so no instance or state is needed. It has no error handling of
        ''' its own: an exception from any Clear call stops the routine, and every list after it in
        ''' the sequence keeps its items. Keep this in mind when deciding where a new silo goes.
        ''' RemoteServer_UpdateScript is not among the lists here, so its items only drop out
        ''' through the expiry loop in its own Get.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' CacheItemList is declared Friend on each API class, and this routine can reach it
            ' because it sits in the same assembly. In the API classes shown, the list is a
            ' BlockingCollection, which has no Clear method of its own, so emptying goes through
            ' this helper.
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.CommType_ByPurchaseOrder.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.ContactLog.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.ContactLog_ActionCount.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList)
            ' The menu-count flag is set right after the ContactLog_ActionCount list is cleared
            ' and before the action list is cleared. It is set unconditionally, even when the
            ' lists were already empty, and nothing here sets it back to False.
            ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.ContactLog_ActionList.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Movement.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrder.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrder_List.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrder_RecipientList.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderCreditLine.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderLine.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Analysis.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Delivery.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_DeliveryList.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_GridList.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_List.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Search.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Quote.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Quote_Editor.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Quote_List.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Quote_Report.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Quote_Search.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList)

            ' Second block: user, password-reset, two-factor, SQL login and permission caches. For
            ' the SQLUser_Invalid silo shown, clearing means its next Get finds nothing cached and
            ' reruns usp_Permissions_GetSQLUser_Invalid.
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBUser.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBUser_IsVerifyEmailPending.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBUser_List.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBUser_SimpleList.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBUser_SQLServerList.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Permissions.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.SQLUser_Invalid.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.SQLUser_Missing.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.TwoFactorDevice.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.TwoFactorDevice.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.UnauthorisedSession.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList)

            ' Third block: configuration, schedule, scheduler job, SQL timeout alert text and
            ' website action caches. A new silo's list must be added to one of these blocks with
            ' its matching CacheItem type, or it is only ever emptied by the expiry loop inside
            ' its own Get.
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Config.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Config_SMSAlertRecipientList.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config_SMSAlertRecipientList.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.Config_UpdateScript.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config_UpdateScript.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBSchedule.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBScheduleJob.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.DBScheduler_List.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.ErrorLog_SQLTimeoutAlertText.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList)
            DAL.Helpers.Extensions.Clear(Of ZALRONOR.Common.DAL.Silos.WebsiteAction.CacheItem)(ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList)

        End Sub

    End Class

End Namespace
