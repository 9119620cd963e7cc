Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DatabaseBackup
''' <summary>
''' -Refreshes the cache for a call
''' -Do not modify as the file will be regenerated the next time Steptwo 1 is run and you will lose your modifications.  If you need custom hooks or logic in your CacheExpiry partial classes, please see the pattern in SuperStar
''' </summary>
Partial Public Class CacheExpiry
   ''' <summary>
   ''' Clears every cached list that the backup process's data changes can leave stale. Any list
   ''' missing here keeps serving its old cached rows after the process runs.
   ''' </summary>
   Public Shared Sub ExpireProcessRelatedCache()
      'This sub expires the cache for the stored proc: dbo.usp_DatabaseBackup_GetProcessRelatedCache
      'that can have an UPDATE/DELETE SQL stored proc and an INSERT SQL stored proc

      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
      RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ' This only sets a flag rather than clearing a list. Whatever reads IsRefreshMenuCount must
      ' do the menu-count refresh itself.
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
      ' User, permission and session lists are cleared as well as the purchase order and quote
      ' lists.
      RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
      RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
      ' Config and schedule lists are cleared too, so their settings are read again after the
      ' process.
      RENNONOR.DataLayer.Config.CacheItemList.Clear()
      RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
      RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
      RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()

   End Sub

End Class

End Namespace
