' Holds string keys for filter data, two tabs, one grid and two GRID_-prefixed buttons whose
' values repeat their identifiers.
Namespace SupplierProduct.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
