' Holds string keys for filter data, a grid tab, a check-in sheet tab, one grid and two grid
' buttons whose values repeat their identifiers.
Namespace PurchaseOrder_Delivery.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_CHECKINSHEET As String = "CheckInSheet"

    Public Const GRID As String = "Grid"
    Public Const GRID_EDITPURCHASEORDER_DELIVERYBUTTON As String = "GRID_EDITPURCHASEORDER_DELIVERYBUTTON"
    Public Const GRID_EDITPURCHASEORDERLINE_DELIVERYBUTTON As String = "GRID_EDITPURCHASEORDERLINE_DELIVERYBUTTON"

End Module
End Namespace
