' Empties the cached item lists of a broad set of RENNONOR.DataLayer classes, so that entries
' cached before the call are no longer held. A single shared routine does the work, taking no
' input and returning no result. It clears each class's CacheItemList in three groups: first job,
' product, purchase order, quote, stock and related business data, then user, permission and
' session data, then scheduled job and website action data. It also sets the
' RENNONOR.IsRefreshMenuCount flag. The groups share no state beyond those lists and that flag.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_VerifyEmailSent
	''' <summary>
	''' The routine is Shared, so callers reach it through the class name and need no instance.
	''' </summary>
	Public Class CacheExpiry
		''' <summary>
		''' Expires process related cache
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

			' Each list is reached through the data-layer type path rather than through an object,
			' so the clear reaches every caller that reads that list in the process.
			RENNONOR.DataLayer.Client.CacheItemList.Clear()
			RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
			RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
			RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
			' The flag is set right after the ContactLog action count cache is emptied, and
			' nothing in this routine sets it back to False.
			RENNONOR.IsRefreshMenuCount = True
			' The steps run in one pass with no error handling, so an exception from any Clear
			' call leaves every list after it still filled.
			RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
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
			RENNONOR.DataLayer.Product.CacheItemList.Clear()
			RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
			RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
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
			RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
			RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
			RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
			RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
			RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
			RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

			' Delete their cache
			RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
			' This group covers the pending email checks, user lists, role security, permissions
			' and SQL user checks, so all of them are emptied together whatever change prompted
			' the call.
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
			RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()

			' Delete our cache
			RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
			' If no call above threw, every list named in the routine has been emptied once this
			' line returns.
			RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

		End Sub

	End Class
End Namespace
