' Empties the in-memory cache lists of a fixed set of data-layer objects (purchase orders, quotes,
' contact logs, users, permissions, sessions, config and schedules) and raises the flag asking for
' menu counts to be refreshed. It keeps no state of its own and takes no input. It can therefore
' be called at any time, and calling it again just clears lists that are already empty.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Constants.Extensions
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports System.Data.SqlClient

Namespace Silos.Config_ClearSecurityRefresh
    Public Class CacheExpiry
        ''' <summary>
        ''' Shared, so callers need no instance. Once it returns, each listed object has no cached
        ''' items left, and its next read has to build a new item from the database.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear
            ' The menu-count flag is set next to the ContactLog_ActionCount clear. This method
            ' only ever sets it to True and never resets it, so whatever reads the flag decides
            ' when to clear it.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear
            RENNONOR.DataLayer.Movement.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
            RENNONOR.DataLayer.Quote.CacheItemList.Clear
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear
            RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear
            RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear
            ' Config and the three schedule caches come last. Nothing is read back between clears,
            ' so as far as this method shows, the order of these calls does not change the
            ' outcome.
            RENNONOR.DataLayer.Config.CacheItemList.Clear
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear
        End Sub
    End Class
End Namespace
