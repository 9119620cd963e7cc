' Keeps string keys: two tab values, a grid value made by adding "Grid" to the
' TAB_PRODUCTSELECTIONITEM value, button keys that repeat their names, and a delete key prefixed
' by the upper-cased grid value.
Namespace ProductSelection.Details
Module Constants

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_PRODUCTSELECTIONITEM As String = "ProductSelectionItem"

    Public Const PRODUCTSELECTIONITEMGRID As String = "ProductSelectionItemGrid"
    Public Const ADDPRODUCTSELECTIONBUTTON As String = "ADDPRODUCTSELECTIONBUTTON"
    Public Const EDITPRODUCTSELECTIONCOPYBUTTON As String = "EDITPRODUCTSELECTIONCOPYBUTTON"
    Public Const DELETEBUTTON As String = "DELETEBUTTON"

    Public Const PRODUCTSELECTIONITEMGRID_DELETEBUTTON As String = "PRODUCTSELECTIONITEMGRID_DELETEBUTTON"

End Module
End Namespace
