Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Silos.Client
Imports ZALRONOR.Common.DAL.Silos.Client_List
Imports ZALRONOR.Common.DAL.Silos.Client_SimpleList
Imports ZALRONOR.Common.DAL.Silos.CommType_ByPurchaseOrder
Imports ZALRONOR.Common.DAL.Silos.ContactLog
Imports ZALRONOR.Common.DAL.Silos.ContactLog_ActionCount
Imports ZALRONOR.Common.DAL.Silos.ContactLog_ActionList
Imports ZALRONOR.Common.DAL.Silos.DBUser
Imports ZALRONOR.Common.DAL.Silos.DBUser_IsNotTwoFactorSent
Imports ZALRONOR.Common.DAL.Silos.DBUser_IsNotVerified
Imports ZALRONOR.Common.DAL.Silos.DBUser_IsPasswordResetRequired
Imports ZALRONOR.Common.DAL.Silos.DBUser_List
Imports ZALRONOR.Common.DAL.Silos.DBUserPermission
Imports ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity
Imports ZALRONOR.Common.DAL.Silos.DBUserRoleSecurity_List
Imports ZALRONOR.Common.DAL.Silos.Permissions
Imports ZALRONOR.Common.DAL.Silos.Permissions_Web
Imports ZALRONOR.Common.DAL.Silos.Config
Imports ZALRONOR.Common.DAL.Silos.DBSchedule
Imports ZALRONOR.Common.DAL.Silos.DBScheduleJob
Imports ZALRONOR.Common.DAL.Silos.DBScheduler_List
Imports ZALRONOR.Common.DAL.Silos.Job
Imports ZALRONOR.Common.DAL.Silos.Job_ByPurchaseOrder
Imports ZALRONOR.Common.DAL.Silos.Job_CostSummary
Imports ZALRONOR.Common.DAL.Silos.Job_Editor
Imports ZALRONOR.Common.DAL.Silos.Job_List
Imports ZALRONOR.Common.DAL.Silos.Job_SimpleList
Imports ZALRONOR.Common.DAL.Silos.JobProduct
Imports ZALRONOR.Common.DAL.Silos.JobProduct_StockRequiredList
Imports ZALRONOR.Common.DAL.Silos.JobProduct_Total
Imports ZALRONOR.Common.DAL.Silos.JobProductItem
Imports ZALRONOR.Common.DAL.Silos.Movement
Imports ZALRONOR.Common.DAL.Silos.Movement_CurrentStockReq
Imports ZALRONOR.Common.DAL.Silos.Product
Imports ZALRONOR.Common.DAL.Silos.Product_List
Imports ZALRONOR.Common.DAL.Silos.Product_SimpleList
Imports ZALRONOR.Common.DAL.Silos.ProductionList
Imports ZALRONOR.Common.DAL.Silos.ProductionList_List
Imports ZALRONOR.Common.DAL.Silos.ProductionListItem
Imports ZALRONOR.Common.DAL.Silos.ProductionListItem_ReturnToStock
Imports ZALRONOR.Common.DAL.Silos.ProductOption
Imports ZALRONOR.Common.DAL.Silos.ProductSelectionItem
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder_List
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrder_RecipientList
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderCreditLine
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Analysis
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Delivery
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_DeliveryList
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_GridList
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_List
Imports ZALRONOR.Common.DAL.Silos.PurchaseOrderLine_Search
Imports ZALRONOR.Common.DAL.Silos.Quote
Imports ZALRONOR.Common.DAL.Silos.Quote_Editor
Imports ZALRONOR.Common.DAL.Silos.Quote_List
Imports ZALRONOR.Common.DAL.Silos.Quote_Report
Imports ZALRONOR.Common.DAL.Silos.Quote_Search
Imports ZALRONOR.Common.DAL.Silos.StockAllocation_Available
Imports ZALRONOR.Common.DAL.Silos.StockAllocation_Available_List
Imports ZALRONOR.Common.DAL.Silos.StockTake
Imports ZALRONOR.Common.DAL.Silos.StockTake_List
Imports ZALRONOR.Common.DAL.Silos.StocktakeItem
Imports ZALRONOR.Common.DAL.Silos.StocktakeItem_Totals
Imports ZALRONOR.Common.DAL.Silos.SupplierProduct
Imports ZALRONOR.Common.DAL.Silos.SupplierProduct_SimpleList
Imports ZALRONOR.Common.DAL.Silos.Timesheet
Imports ZALRONOR.Common.DAL.Silos.WebsiteAction
Imports ZALRONOR.Common.DAL.Silos.SQLUser_Inactive
Imports ZALRONOR.Common.DAL.Silos.SQLUser_IsMissing
Imports ZALRONOR.Common.DAL.Silos.UnauthorisedSession

Namespace Silos.DBUser_IsVerified

    ''' <summary>
    ''' This class is declared in the DBUser_IsVerified namespace. The CacheExpiry in DBUser_List
    ''' below has no members.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Clears the cache of every silo listed, so each one queries the database on its next call
        ''' instead of returning rows read before the save. A silo left out of this list keeps
        ''' serving its cached rows after a save.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each line empties one silo's CacheItemList, reached by name rather than passed in.
            ' The method therefore takes no arguments and clears the same lists whichever save
            ' path calls it. The clears run in source order with no Try block, so an exception
            ' from any one of them ends the method and leaves every list below it still holding
            ' its rows.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' The contact log silo and its ActionCount and ActionList views are all emptied in
            ' this one call, so once the method returns none of the three holds rows read before
            ' it ran.
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' This is set alongside the ContactLog_ActionCount clear, so it is raised on every
            ' call of this method, whatever was saved.
            RENNONOR.IsRefreshMenuCount = True
            ' This method only raises IsRefreshMenuCount and never lowers it, so calling it twice
            ' in a row leaves the flag True, just as one call does.
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            ' The Job silo and its ByPurchaseOrder, CostSummary, Editor, List and SimpleList views
            ' are separate caches. Clearing Job alone would leave the five views serving old rows,
            ' so all six are cleared here.
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            ' JobProduct, its stock-required list, its total and its item silo follow the jobs
            ' group. A total is read fresh after a save only because JobProduct_Total is emptied
            ' here, alongside the rows it covers.
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            ' Movement and Movement_CurrentStockReq are emptied in the same call as the stock
            ' allocation and stocktake silos further down. After one call, every stock-related
            ' silo reloads, not just the one the save touched.
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            ' The product record, its two lists, its options and its selection items are cleared
            ' as five separate caches. A product save therefore refreshes each of them on their
            ' next read.
            RENNONOR.DataLayer.Product.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            ' The four production list silos include ProductionListItem_ReturnToStock. It is
            ' cleared here rather than with the stock group, and since every clear finishes before
            ' the method returns, its position only matters if an earlier Clear throws.
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
            ' The purchase order header, list, recipient list and credit line silos come before
            ' the line silos, so a failure in any line clear still leaves these four emptied.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            ' The seven PurchaseOrderLine silos are separate caches. Each view of the lines, from
            ' analysis and delivery through to grid, list and search, has to be emptied by its own
            ' line.
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            ' All five Quote silos, from the editor to the report and search views, are cleared
            ' together, so none of them can serve a quote read before the save.
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            ' The available stock allocation silo and its list are both cleared, so the single
            ' record and the list view reload together on their next read.
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            ' The stocktake header, its list, its items and the item totals are four caches.
            ' Clearing all four keeps the totals from being served out of step with the items they
            ' sum.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            ' The supplier product silo and its simple list are emptied as a pair, like the other
            ' record-and-list pairs above.
            RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
            ' Timesheet and WebsiteAction are the last business silos. The user and security group
            ' follows them.
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
            ' The DBUser silos are cleared too, so user and permission lists reflect a save on
            ' their next read.
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
            ' Empties the cache that DBUser_List.API.Get searches, so its next call finds no match
            ' and runs usp_Permissions_GetDBUser_List.
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            ' The permission and role silos are cleared after the user silos, so an exception in
            ' one of the user clears leaves these still cached.
            RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            ' SQLUser_Inactive, SQLUser_IsMissing and UnauthorisedSession are emptied alongside
            ' the user silos. Because of that, a save of any kind also makes these status checks
            ' read the database again.
            RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' Config and scheduler caches are cleared as well, so every save also forces these to
            ' reload.
            RENNONOR.DataLayer.Config.CacheItemList.Clear()
            ' The three scheduler caches are cleared last. If the method returns normally, every
            ' list named above has been cleared.
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
        End Sub
    End Class

End Namespace

Namespace Silos.DBUser_List

    ''' <summary>
    ''' This class has no members. The clearing lives in the DBUser_IsVerified CacheExpiry above.
    ''' </summary>
    Public Class CacheExpiry
    End Class

End Namespace
