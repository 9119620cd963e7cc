' Holds string keys for filter data, two tabs, one grid and three GRID_-prefixed view buttons
' whose values repeat their identifiers.
Namespace Stock_Total.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const GRID_VIEWSTOCK_MANAGEBUTTON As String = "GRID_VIEWSTOCK_MANAGEBUTTON"
    Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"
    Public Const GRID_VIEWSTOCKALLOCATION_AVAILABLEBUTTON As String = "GRID_VIEWSTOCKALLOCATION_AVAILABLEBUTTON"

End Module
End Namespace
