Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUserRoleSecurity
''' <summary>
''' Holds no state of its own; its one Shared method reaches into the shared DataLayer silos and
''' empties their CacheItemList collections, so it can be called from anywhere without an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears each listed silo's cache so its next Get goes back to the database instead of serving
    ''' rows cached before the save. The list is broad: job, stock, purchasing, quote, user,
    ''' permission and schedule caches are all dropped on any save. A silo whose cache is left out
    ''' of this list keeps serving its cached rows after a save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' The clears run one after another with no condition and no Try/Catch. If any Clear
        ' throws, the exception leaves the sub at that point and every cache listed after it keeps
        ' its old rows; the user, permission and schedule caches near the end are the most exposed
        ' to that. The full client silo, its list and its simple list are separate members, each
        ' with its own CacheItemList, so each has to be cleared by name.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Sets the menu-count refresh flag alongside the contact-log action caches, so menu counts
        ' get recomputed as well as the cached rows.
        ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
        ' The flag is set before the action list is cleared rather than after all the clears, so
        ' it is already True even if a later Clear throws.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        ' Job and every job view listed after it, covering the purchase-order lookup, cost
        ' summary, editor, list and simple list, each hold a separate cache. Clearing Job alone
        ' would leave the views serving their old rows.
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
        ' Stock movement caches sit with the product caches after the job group; each is its own
        ' list, so clearing Product does not reach Movement_CurrentStockReq.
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
        ' Purchase orders have the most entries here: the order, its list and recipient list,
        ' credit lines, and seven line views from PurchaseOrderLine through
        ' PurchaseOrderLine_Search. A new line view needs its own Clear alongside these.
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
        ' The quote caches include the report and search results as well as the editor and list,
        ' so a report built after a save does not reuse cached quote rows.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
        ' Derived results such as the available-stock lists and StocktakeItem_Totals are cached
        ' like any other silo. They are emptied here rather than recalculated, so the next Get
        ' fetches them again.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
        ' User and permission caches are also cleared, so security lookups cached before a save
        ' are not reused after it.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        ' The two-factor, verification and password-reset checks each live in a cache separate
        ' from DBUser, so each is cleared on its own line. Leaving one out would let that check
        ' keep an answer from before the save.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        ' Clears the IsFullAccess cache, which has no clearing of its own.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
        ' The SQL login state and unauthorised-session caches close the security group, so checks
        ' made after a save go back to the database.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        ' Config and scheduler caches are included too, so every save makes these settings be read
        ' again.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        ' After this final clear the sub returns nothing; it gives no count and no signal of which
        ' caches held rows.
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
    End Sub

End Class
End Namespace
