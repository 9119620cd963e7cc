' Holds string keys for filter data, two tabs, one grid, one screen button and four GRID_-prefixed
' buttons; each button value repeats its identifier, and TAB_GRID and GRID both equal "Grid".
Namespace StockRequired.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const ADDPURCHASEORDERBUTTON As String = "ADDPURCHASEORDERBUTTON"
    Public Const GRID_VIEWSUPPLIERPRODUCTBUTTON As String = "GRID_VIEWSUPPLIERPRODUCTBUTTON"
    Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"
    Public Const GRID_VIEWSTOCK_MANAGEBUTTON As String = "GRID_VIEWSTOCK_MANAGEBUTTON"
    Public Const GRID_VIEWJOBPRODUCTBUTTON As String = "GRID_VIEWJOBPRODUCTBUTTON"

End Module
End Namespace
