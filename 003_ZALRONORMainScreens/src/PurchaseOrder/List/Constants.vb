' Holds string keys for filter data, two tabs, one grid and two buttons, with the button values
' matching their identifiers.
Namespace PurchaseOrder.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const ADDPURCHASEORDERBUTTON As String = "ADDPURCHASEORDERBUTTON"
    Public Const GRID_EDITPURCHASEORDERBUTTON As String = "GRID_EDITPURCHASEORDERBUTTON"

End Module
End Namespace
