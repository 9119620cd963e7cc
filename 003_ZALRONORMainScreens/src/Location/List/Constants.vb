' Holds three string keys as constants; TAB_GRID and GRID both have the value "Grid".
Namespace Location.List
Module Constants

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const GRID_EDITLOCATIONBUTTON As String = "GRID_EDITLOCATIONBUTTON"

End Module
End Namespace
