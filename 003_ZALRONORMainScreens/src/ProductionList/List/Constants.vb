' Holds string keys for filter data, one tab, one grid and two grid buttons; TAB_GRID and GRID
' share "Grid".
Namespace ProductionList.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const GRID_EDITPRODUCTIONLISTBUTTON As String = "GRID_EDITPRODUCTIONLISTBUTTON"
    Public Const GRID_EDITRETURNTOSTOCKLISTBUTTON As String = "GRID_EDITRETURNTOSTOCKLISTBUTTON"

End Module
End Namespace
