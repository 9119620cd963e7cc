' Holds string keys for filter data, one tab, one grid, an add button and a grid edit button.
Namespace Stocktake.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const ADDSTOCKTAKEBUTTON As String = "ADDSTOCKTAKEBUTTON"
    Public Const GRID_EDITSTOCKTAKEBUTTON As String = "GRID_EDITSTOCKTAKEBUTTON"

End Module
End Namespace
