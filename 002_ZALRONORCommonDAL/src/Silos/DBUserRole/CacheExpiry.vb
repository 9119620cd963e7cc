' Empties a fixed group of data-layer cache lists reached through RENNONOR.DataLayer when a
' DBUserRole changes, and sets the RENNONOR.IsRefreshMenuCount flag to True. Both shared subs run
' the same sequence of Clear calls, one list per data-layer type, covering contact logs, purchase
' orders, quotes, users, roles, permissions, SQL users and roles, config and schedules. The class
' holds no state of its own and acts only on those shared lists and the one flag, so each call
' affects every consumer of them. Neither sub takes an argument, so every listed cache is emptied
' whichever role was saved or deleted.
Option Explicit On
Option Strict On

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUserRole
''' <summary>
''' This class is used to clear the caches related to DBUserRole
''' </summary>
Public Class CacheExpiry

	''' <summary>
	''' Clears the cache lists related to saving a DBUserRole
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()

		' Each Clear empties the whole list for one type rather than removing entries for a single
		' role, so calling either sub twice in a row is harmless and simply leaves the lists empty
		' again.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
		' The flag is set after only three lists have been cleared, so if any later Clear throws,
		' the flag stays True while the remaining lists keep their entries.
		ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		' The purchase order and purchase order line lists follow as one group; a new variant of
		' these types needs its own Clear added here and in ExpireDeleteRelatedCache, because the
		' two bodies are separate copies.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
		' The quote lists are cleared unconditionally, like every other list in this sub; nothing
		' here checks whether a list holds entries before clearing it.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
		' Every user cache, the flag-specific ones included, is emptied here; clearing an already
		' empty list changes nothing.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
		' This silo's own DBUserRole list is cleared together with the role security lists, so
		' after a save none of the role or role security caches keep entries.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRole.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLRole_Inactive.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
		' Config and schedule caches close the set; a list added to one sub but not the other
		' would make save and delete expire different caches.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()

	End Sub

	''' <summary>
	''' Clears the cache lists related to deleting a DBUserRole
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()

		' This is the same set of caches as ExpireSaveRelatedCache.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		' The delete path clears the lists in the same order as the save path, which keeps the two
		' sequences easy to check against each other when one is edited.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
		' As in the save path, the flag is raised after three clears, so an exception in a later
		' Clear leaves it True with only some caches emptied.
		ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
		' Emptying the role list on delete means no cached entry for the removed role survives,
		' since the whole list is cleared rather than one row.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRole.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
		' ExpireSaveRelatedCache clears this cache as well.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLRole_Inactive.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
		' Config and schedule lists end the delete sequence exactly as they end the save sequence.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()

	End Sub

End Class
End Namespace
