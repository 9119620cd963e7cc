' Holds string keys for filter data, one tab, one grid and one grid transfer button.
Namespace StockAllocation_Available.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const GRID_EDITSTOCKALLOCATION_TRANSFERBUTTON As String = "GRID_EDITSTOCKALLOCATION_TRANSFERBUTTON"

End Module
End Namespace
