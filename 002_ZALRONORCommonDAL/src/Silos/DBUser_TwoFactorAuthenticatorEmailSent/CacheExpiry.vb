' Holds one shared method that empties the cache lists of seventy silos reached through
' RENNONOR.DataLayer and sets the shared IsRefreshMenuCount flag. The work is a straight run of
' statements with no loop, condition or return value, so each call clears the same silos in the
' same order. A silo with nothing cached is simply left empty, so repeated calls do no harm. If
' any single Clear throws, the statements after it do not run and the exception leaves the method.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_TwoFactorAuthenticatorEmailSent
''' <summary>
''' Has no instance state, and its only member is Shared, so callers use it without creating an
''' object.
''' </summary>
Public Class CacheExpiry
	''' <summary>
	''' Called from the Finally of API.Execute in this namespace, so it runs after every execution,
	''' whether it succeeded or not. It works on the shared silos reached through RENNONOR.DataLayer, so
	''' clearing here affects every caller using them. The list does not include
	''' DBUser_TwoFactorAuthenticatorEmailSent itself.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		' Each line empties the cached items that one silo holds in its CacheItemList. The client
		' silos come first.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
		' The clears cover these groups in order: clients, communication types, contact logs,
		' jobs, job products, movements, products, production lists, purchase orders, quotes,
		' stock allocation, stocktakes, supplier products and timesheets. The user and permission
		' silos come after them.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
		' This is a flag, not a cache clear. Nothing in this method reads it, so its effect
		' depends on whatever checks it later. Its position between the ContactLog clears does not
		' change what those clears do.
		ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
		' The purchase-order block is the longest run of clears. It covers the order, its
		' recipients, credit lines and each PurchaseOrderLine view listed.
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
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
		' From here the clears cover user, role security, permission, SQL user check and
		' unauthorised session silos. These include the other pending-email checks.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
		' These are the final two clears. To include another silo in this expiry, add one more
		' line of the same form, because nothing here lists the silos generically.
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
		ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
	End Sub

End Class
End Namespace
