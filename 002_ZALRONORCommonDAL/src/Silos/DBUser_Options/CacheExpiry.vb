Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_Options

    ''' <summary>
    ''' Runs one shared routine that holds no state of its own and returns nothing. It works only on
    ''' state held elsewhere: the shared CacheItemList of each RENNONOR.DataLayer query type and the
    ''' RENNONOR.IsRefreshMenuCount flag, which other readers share. Callers run it after a save,
    ''' and any code that reads those lists or that flag sees the result on its next access.
    ''' </summary>
    Public Class CacheExpiry


        ''' <summary>
        ''' Empties every cache listed here on any save, whichever record changed, so the next read
        ''' of each goes back to the database. A new cached query whose rows a save can change needs
        ''' its own line here, or it keeps serving stale rows.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each line empties its own shared list, apart from one that sets a flag, so the order
            ' of these lines does not change the end state. There is no error handling here, so an
            ' exception from any Clear ends the sub at that line and leaves every later cache in
            ' the list still filled.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' The first group runs in alphabetical order by type name, from Client to
            ' WebsiteAction. A new query type can go in at its sorted place so a maintainer can
            ' check quickly whether it is already listed.
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' This sets a flag instead of clearing a cache, so the menu counts are rebuilt by
            ' whatever reads it, not here. It sits beside the contact-log action caches it relates
            ' to.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            ' The job record, its editor, cost summary, list and simple-list views are each cached
            ' under a separate type. Emptying one of them does not empty the others, so every view
            ' of a job needs its own line.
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
            ' These eleven lines cover the purchase-order header, its credit lines and every
            ' cached view of its order lines, from analysis and delivery through to the grid, list
            ' and search queries.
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
            ' The stock-allocation, stocktake and supplier-product caches follow the same pattern:
            ' the record type and its list or totals variants each hold separate rows.
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
            ' User, permission, role and session caches are cleared too, so changes to access
            ' rights show on the next lookup instead of waiting for those caches to empty.
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            ' Each DBUser_Is… type is its own cached query, separate from the DBUser record cache
            ' cleared just above. Clearing DBUser alone would leave these flag lookups returning
            ' their old answers.
            RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' DBScheduleJob comes after the user and session block rather than in alphabetical
            ' order. Where it sits has no effect, since every line runs on each call.
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
