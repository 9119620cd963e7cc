' Holds three string keys; TAB_GRID and GRID are both "Grid".
Namespace ProductType.List
Module Constants

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
