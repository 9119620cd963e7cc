' Defines the keys for the JobProduct details screen: a view-data key, seven tab keys, five grid
' ids, and button keys grouped by header, Main tab, the main grid and the JobProduct_Total and
' StockAllocation tabs. Each button key's value is its own name, and tab-specific keys carry their
' tab or grid as a prefix.
Option Explicit On
Option Strict On

Namespace JobProduct.Details
  Friend Module Constants

#Region "View Data"

    Friend Const FILTER_DATA = "FILTER_DATA"

#End Region


#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"
    ''' <summary>
    ''' Tab values are mixed case, and the matching grid ids add "Grid" to them; for example,
    ''' "JobProduct_Total" becomes "JobProduct_TotalGrid" in JOBPRODUCT_TOTALGRID.
    ''' </summary>
    Friend Const TAB_JOBPRODUCT_TOTAL = "JobProduct_Total"
    Friend Const TAB_STOCKALLOCATION = "StockAllocation"
    ''' <summary>
    ''' This module defines grid ids only for the BOMCosting and BOMSignOut tabs, not for the two
    ''' report tabs.
    ''' </summary>
    Friend Const TAB_BOMCOSTINGREPORT = "BOMCostingReport"
    Friend Const TAB_BOMSIGNOUTSHEET = "BOMSignOutSheet"
    Friend Const TAB_BOMCOSTING = "BOMCosting"
    Friend Const TAB_BOMSIGNOUT = "BOMSignOut"

#End Region

#Region "Control Constants"

    ''' <summary>
    ''' There is no TAB_GRID here. The GRID_ button keys below use this id's prefix, while the other
    ''' grids' buttons use their own grid names as prefixes.
    ''' </summary>
    Friend Const GRID = "Grid"
    Friend Const JOBPRODUCT_TOTALGRID = "JobProduct_TotalGrid"
    Friend Const STOCKALLOCATIONGRID = "StockAllocationGrid"
    Friend Const BOMCOSTINGGRID = "BOMCostingGrid"
    Friend Const BOMSIGNOUTGRID = "BOMSignOutGrid"

    '' Header Buttons
    Friend Const EDITJOBBUTTON = "EDITJOBBUTTON"
    Friend Const VIEWPRODUCTIONLISTBUTTON = "VIEWPRODUCTIONLISTBUTTON"
    Friend Const EDITPRODUCTIONLISTBUTTON = "EDITPRODUCTIONLISTBUTTON"

    'Main Tab
    Friend Const MAIN_ADDJOBPRODUCTBUTTON = "MAIN_ADDJOBPRODUCTBUTTON"
    Friend Const MAIN_ADDPRODUCTSELECTION_CREATEFROMJOBBUTTON = "MAIN_ADDPRODUCTSELECTION_CREATEFROMJOBBUTTON"
    Friend Const MAIN_ADDPRODUCTBUTTON = "MAIN_ADDPRODUCTBUTTON"

    '' Grids
    Friend Const GRID_DELETEBUTTON = "GRID_DELETEBUTTON"

    '' Grid 
    Friend Const GRID_EDITPRODUCTBUTTON = "GRID_EDITPRODUCTBUTTON"
    Friend Const GRID_EDITPRODUCTSELECTIONBUTTON = "GRID_EDITPRODUCTSELECTIONBUTTON"
    Friend Const GRID_ADDPRODUCTOPTIONBUTTON = "GRID_ADDPRODUCTOPTIONBUTTON"
    Friend Const GRID_EDITJOBPRODUCTITEMBUTTON = "GRID_EDITJOBPRODUCTITEMBUTTON"

    ' JobProduct_Total Tab
    Friend Const JOBPRODUCT_TOTAL_EDITRETURNTOSTOCKLISTBUTTON = "JOBPRODUCT_TOTAL_EDITRETURNTOSTOCKLISTBUTTON"
    '' Grid JobProduct_Total Tab
    Friend Const JOBPRODUCT_TOTALGRID_VIEWSTOCK_TOTALBUTTON = "JOBPRODUCT_TOTALGRID_VIEWSTOCK_TOTALBUTTON"
    Friend Const JOBPRODUCT_TOTALGRID_EDITPRODUCTIONLISTBUTTON = "JOBPRODUCT_TOTALGRID_EDITPRODUCTIONLISTBUTTON"


    ' StockAllocation Tab
    '' Grid StockAllocation Tab
    Friend Const STOCKALLOCATIONGRID_EDITPURCHASEORDERBUTTON = "STOCKALLOCATIONGRID_EDITPURCHASEORDERBUTTON"


#End Region

  End Module
End Namespace
