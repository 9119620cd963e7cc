Namespace Silos.DBUser_IsTemporaryPassword
	''' <summary>
	''' Clears cached results for every silo listed here, so later reads go back to the database
	''' instead of serving entries from before the change.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Each call names the silo's own CacheItem type, which must match the element type of that
		''' silo's CacheItemList. The clears run one after another with no catch, so an exception
		''' from one leaves every later list uncleared. A silo whose results can change with this
		''' process needs its own line here, or it keeps returning old entries.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' The three Client caches are cleared first. Each line names its silo twice, once in
			' the type argument and once in the list path, so renaming or copying a silo means
			' editing both halves of the line.
			Helpers.Extensions.Clear(Of Client.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
			Helpers.Extensions.Clear(Of Client_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
			Helpers.Extensions.Clear(Of Client_SimpleList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList)
			Helpers.Extensions.Clear(Of CommType_ByPurchaseOrder.CacheItem)(Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList)
			' Both ContactLog caches are emptied before the menu-count flag is raised. If either
			' of these clears throws, the assignment below is never reached and the flag keeps
			' whatever value it had before.
			Helpers.Extensions.Clear(Of ContactLog.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList)
			Helpers.Extensions.Clear(Of ContactLog_ActionCount.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList)
			' The menu-count flag is set right after the action-count cache is emptied, so it is
			' already set even if a later clear throws.
			Common.Helpers.RENNONOR.IsRefreshMenuCount = True
			' This clear and every one after it run after the flag is already true. A true flag
			' therefore does not show that ContactLog_ActionList or any later cache was emptied.
			Helpers.Extensions.Clear(Of ContactLog_ActionList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList)
			' Each Job variant (by purchase order, cost summary, editor, list, simple list) keeps
			' its own cache list. Clearing the base Job list leaves the others untouched, so all
			' six are listed.
			Helpers.Extensions.Clear(Of Job.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList)
			Helpers.Extensions.Clear(Of Job_ByPurchaseOrder.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList)
			Helpers.Extensions.Clear(Of Job_CostSummary.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList)
			Helpers.Extensions.Clear(Of Job_Editor.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList)
			Helpers.Extensions.Clear(Of Job_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList)
			Helpers.Extensions.Clear(Of Job_SimpleList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList)
			' The four JobProduct caches follow, covering the base item, the stock-required list,
			' the total and the individual items. Each one must be cleared separately for the same
			' reason.
			Helpers.Extensions.Clear(Of JobProduct.CacheItem)(Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList)
			Helpers.Extensions.Clear(Of JobProduct_StockRequiredList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList)
			Helpers.Extensions.Clear(Of JobProduct_Total.CacheItem)(Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList)
			Helpers.Extensions.Clear(Of JobProductItem.CacheItem)(Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList)
			' Movement and its current-stock-requirement variant have separate caches, and both
			' are cleared here.
			Helpers.Extensions.Clear(Of Movement.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList)
			Helpers.Extensions.Clear(Of Movement_CurrentStockReq.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList)
			' The Product caches come next: the base silo, its list and its simple list.
			Helpers.Extensions.Clear(Of Product.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList)
			Helpers.Extensions.Clear(Of Product_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList)
			Helpers.Extensions.Clear(Of Product_SimpleList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList)
			' The ProductionList family has four caches, including the return-to-stock item view.
			' Any new ProductionList silo needs its own line in this block, or it keeps serving
			' old entries.
			Helpers.Extensions.Clear(Of ProductionList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList)
			Helpers.Extensions.Clear(Of ProductionList_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList)
			Helpers.Extensions.Clear(Of ProductionListItem.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList)
			Helpers.Extensions.Clear(Of ProductionListItem_ReturnToStock.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList)
			' ProductOption and ProductSelectionItem each get their own clear call.
			Helpers.Extensions.Clear(Of ProductOption.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList)
			Helpers.Extensions.Clear(Of ProductSelectionItem.CacheItem)(Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList)
			' This PurchaseOrder block is the longest group, with eleven caches spanning the
			' order, its recipients, credit lines and the line views for analysis, delivery, grid,
			' list and search. Every variant is cleared one by one.
			Helpers.Extensions.Clear(Of PurchaseOrder.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrder_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrder_RecipientList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderCreditLine.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderLine.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderLine_Analysis.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderLine_Delivery.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderLine_DeliveryList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderLine_GridList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderLine_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)
			Helpers.Extensions.Clear(Of PurchaseOrderLine_Search.CacheItem)(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)
			' The five Quote caches cover the base quote, the editor, the list, the report and the
			' search views.
			Helpers.Extensions.Clear(Of Quote.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList)
			Helpers.Extensions.Clear(Of Quote_Editor.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList)
			Helpers.Extensions.Clear(Of Quote_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList)
			Helpers.Extensions.Clear(Of Quote_Report.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList)
			Helpers.Extensions.Clear(Of Quote_Search.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList)
			' The two StockAllocation availability caches are cleared, followed by the four
			' stock-take caches.
			Helpers.Extensions.Clear(Of StockAllocation_Available.CacheItem)(Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList)
			Helpers.Extensions.Clear(Of StockAllocation_Available_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList)
			Helpers.Extensions.Clear(Of StockTake.CacheItem)(Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList)
			Helpers.Extensions.Clear(Of StockTake_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList)
			' StocktakeItem uses a lower-case t, unlike StockTake above. Both the type argument
			' and the list path must keep that exact spelling.
			Helpers.Extensions.Clear(Of StocktakeItem.CacheItem)(Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)
			Helpers.Extensions.Clear(Of StocktakeItem_Totals.CacheItem)(Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)
			' The SupplierProduct caches come next, then the Timesheet and WebsiteAction silos,
			' each with a single cache.
			Helpers.Extensions.Clear(Of SupplierProduct.CacheItem)(Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList)
			Helpers.Extensions.Clear(Of SupplierProduct_SimpleList.CacheItem)(Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList)
			Helpers.Extensions.Clear(Of Timesheet.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
			Helpers.Extensions.Clear(Of WebsiteAction.CacheItem)(Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList)
			' The user-related caches start here and run for eight calls: the base user, the
			' two-factor, verification and password-reset flag views, the list, the permissions
			' and the role-security caches.
			Helpers.Extensions.Clear(Of DBUser.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList)
			Helpers.Extensions.Clear(Of DBUser_IsNotTwoFactorSent.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList)
			Helpers.Extensions.Clear(Of DBUser_IsNotVerified.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList)
			Helpers.Extensions.Clear(Of DBUser_IsPasswordResetRequired.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList)
			Helpers.Extensions.Clear(Of DBUser_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList)
			Helpers.Extensions.Clear(Of DBUserPermission.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList)
			Helpers.Extensions.Clear(Of DBUserRoleSecurity.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList)
			Helpers.Extensions.Clear(Of DBUserRoleSecurity_List.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList)
			' The two Permissions caches are cleared next, one for the general view and one for
			' the web view.
			Helpers.Extensions.Clear(Of Permissions.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)
			Helpers.Extensions.Clear(Of Permissions_Web.CacheItem)(Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList)
			' The two SQLUser caches, for inactive and missing users, are cleared one after the
			' other.
			Helpers.Extensions.Clear(Of SQLUser_Inactive.CacheItem)(Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList)
			Helpers.Extensions.Clear(Of SQLUser_IsMissing.CacheItem)(Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList)
			' UnauthorisedSession is cleared just before the final call.
			Helpers.Extensions.Clear(Of UnauthorisedSession.CacheItem)(Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList)
			' This is the last clear. The method returns nothing, so returning normally is the
			' only sign that every listed cache was emptied.
			Helpers.Extensions.Clear(Of DBScheduleJob.CacheItem)(Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList)
		End Sub

	End Class
End Namespace
