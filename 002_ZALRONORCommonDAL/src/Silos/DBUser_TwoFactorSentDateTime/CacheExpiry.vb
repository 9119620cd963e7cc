' Empties the cached result lists of many data-layer types and raises the menu-count refresh flag,
' all from one shared method. Nothing is passed in or returned and the class keeps no state of its
' own; all the work is done on shared members reached through the global RENNONOR helper. The
' unlock-account API in this document calls it from the Finally block around its stored-procedure
' run, so these caches are dropped whether the procedure succeeded or threw. Because each list is
' emptied whole, cached entries for records the call never touched are dropped as well.
#Region "Imports"
Imports ZALRONOR.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Newtonsoft.Json
Imports ZALRONOR.Common.DAL.Helpers
#End Region

Namespace Silos.DBUser_TwoFactorSentDateTime

    ''' <summary>
    ''' Holds a single shared method and no fields, so it needs no instance and no setup before use.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Steps run in sequence with no Try; if one Clear throws, the caches listed after it keep
        ''' their entries and the exception leaves this method to the caller.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ''clear the cache for objects with no direct relationship but where changes to data may affect
            ''what is shown in lists etc.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            ' The list and simple-list client views are cleared together with the single-client
            ' cache, so no shape of client data survives the call.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Not a cache clear: this sets a shared flag to True and nothing here resets it, so
            ' other code is left to notice the flag and recount.
            Global.ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            ' Every job cache, from the single job and editor views to the cost summary and lists,
            ' is emptied; none is kept on the chance that its data did not change.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            ' Movement caches, including the current stock requirement view, are emptied along
            ' with the job-product stock-required list above.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
            ' Every purchase-order view, including line analysis, delivery and search results, is
            ' cleared, since the method takes no arguments and cannot know which records the
            ' procedure changed.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            ' Stock allocation and stocktake caches, totals included, are emptied like any other
            ' list; nothing is recalculated here.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
            ' User, role, permission and session caches come after the business ones; after an
            ' unlock-account run, later reads of these views no longer find entries cached before
            ' the unlock.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' Config and scheduler caches are cleared last, so cached configuration values are
            ' dropped on every call, not only when settings change.
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
