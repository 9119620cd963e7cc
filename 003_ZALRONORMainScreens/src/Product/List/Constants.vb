' Holds string keys for filter data, two tabs, one grid and five buttons; each key's value is its
' own name, except the mixed-case tab and grid values.
Namespace Product.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const ADDPRODUCTBUTTON As String = "ADDPRODUCTBUTTON"
    Public Const ADDPRODUCTSELECTIONBUTTON As String = "ADDPRODUCTSELECTIONBUTTON"
    Public Const GRID_EDITPRODUCTSELECTIONBUTTON As String = "GRID_EDITPRODUCTSELECTIONBUTTON"
    Public Const GRID_VIEWSUPPLIERPRODUCTBUTTON As String = "GRID_VIEWSUPPLIERPRODUCTBUTTON"
    Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"

End Module
End Namespace
