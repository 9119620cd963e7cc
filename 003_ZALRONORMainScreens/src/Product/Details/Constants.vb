' Keeps string keys as constants: two tab values, the grid value "ProductOptionGrid" formed from
' the TAB_PRODUCTOPTION value plus "Grid", and button keys whose values repeat their own names.
Namespace Product.Details
Module Constants

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_PRODUCTOPTION As String = "ProductOption"

    Public Const PRODUCTOPTIONGRID As String = "ProductOptionGrid"
    Public Const ADDPRODUCTBUTTON As String = "ADDPRODUCTBUTTON"
    Public Const DELETEBUTTON As String = "DELETEBUTTON"
    Public Const VIEWSUPPLIERPRODUCTBUTTON As String = "VIEWSUPPLIERPRODUCTBUTTON"

    Public Const PRODUCTOPTIONGRID_DELETEBUTTON As String = "PRODUCTOPTIONGRID_DELETEBUTTON"

End Module
End Namespace
