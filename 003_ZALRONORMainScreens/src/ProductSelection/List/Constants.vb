' Holds string keys for filter data, two tabs, one grid and two buttons; TAB_GRID and GRID are
' both "Grid".
Namespace ProductSelection.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const ADDPRODUCTSELECTIONBUTTON As String = "ADDPRODUCTSELECTIONBUTTON"
    Public Const GRID_EDITPRODUCTSELECTIONBUTTON As String = "GRID_EDITPRODUCTSELECTIONBUTTON"

End Module
End Namespace
