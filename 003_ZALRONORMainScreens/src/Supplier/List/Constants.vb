' Holds string keys for filter data, one tab, one grid, an add button and a grid edit button.
Namespace Supplier.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const ADDSUPPLIERBUTTON As String = "ADDSUPPLIERBUTTON"
    Public Const GRID_EDITSUPPLIERBUTTON As String = "GRID_EDITSUPPLIERBUTTON"

End Module
End Namespace
