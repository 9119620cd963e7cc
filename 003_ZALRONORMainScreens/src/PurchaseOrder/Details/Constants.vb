' Collects this screen's string keys as compile-time constants: six tab values, four grid values
' and thirteen button keys. Each grid value is a tab value with "Grid" added to the end. Each
' button key's value is its own identifier.
Namespace PurchaseOrder.Details
Module Constants

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_PURCHASEORDERLINE As String = "PurchaseOrderLine"
    Public Const TAB_STOCKALLOCATION As String = "StockAllocation"
    Public Const TAB_PURCHASEORDERLINE_DELIVERY As String = "PurchaseOrderLine_Delivery"
    Public Const TAB_PURCHASEORDERCREDITLINE As String = "PurchaseOrderCreditLine"
    Public Const TAB_REPORT As String = "Report"

    ''' <summary>
    ''' For example, "PurchaseOrderLine" from TAB_PURCHASEORDERLINE plus "Grid" gives this value;
    ''' TAB_MAIN and TAB_REPORT have no grid.
    ''' </summary>
    Public Const PURCHASEORDERLINEGRID As String = "PurchaseOrderLineGrid"
    Public Const STOCKALLOCATIONGRID As String = "StockAllocationGrid"
    Public Const PURCHASEORDERLINE_DELIVERYGRID As String = "PurchaseOrderLine_DeliveryGrid"
    Public Const PURCHASEORDERCREDITLINEGRID As String = "PurchaseOrderCreditLineGrid"
    ''' <summary>
    ''' These four button keys carry no tab or grid prefix.
    ''' </summary>
    Public Const ADDPURCHASEORDERBUTTON As String = "ADDPURCHASEORDERBUTTON"
    Public Const CANCELPURCHASEORDERBUTTON As String = "CANCELPURCHASEORDERBUTTON"
    Public Const PENDINGPURCHASEORDERBUTTON As String = "PENDINGPURCHASEORDERBUTTON"
    Public Const EDITPURCHASEORDER_PROCESSBUTTON As String = "EDITPURCHASEORDER_PROCESSBUTTON"
    ''' <summary>
    ''' From here on, each key starts with the upper-cased value of a tab or grid, such as
    ''' PURCHASEORDERLINE_ or PURCHASEORDERLINEGRID_.
    ''' </summary>
    Public Const PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON As String = "PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON"
    Public Const PURCHASEORDERLINE_ADDPRODUCTBUTTON As String = "PURCHASEORDERLINE_ADDPRODUCTBUTTON"
    Public Const PURCHASEORDERLINE_UPDATESUPPLIERPRICESBUTTON As String = "PURCHASEORDERLINE_UPDATESUPPLIERPRICESBUTTON"
    Public Const PURCHASEORDERLINE_VIEWSUPPLIERPRODUCTBUTTON As String = "PURCHASEORDERLINE_VIEWSUPPLIERPRODUCTBUTTON"
    Public Const PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON As String = "PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON"
    Public Const PURCHASEORDERLINEGRID_DELETEBUTTON As String = "PURCHASEORDERLINEGRID_DELETEBUTTON"
    ''' <summary>
    ''' The prefix is the upper-cased TAB_PURCHASEORDERLINE_DELIVERY value, so its inner underscore
    ''' comes from that value and is not a separator.
    ''' </summary>
    Public Const PURCHASEORDERLINE_DELIVERY_VIEWSTOCK_MOVEMENTBUTTON As String = "PURCHASEORDERLINE_DELIVERY_VIEWSTOCK_MOVEMENTBUTTON"
    Public Const PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON As String = "PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON"
    Public Const PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON As String = "PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON"

End Module
End Namespace
