' Holds string keys for filter data, two tabs, one grid, an add button and four GRID_-prefixed
' buttons, each button value matching its identifier; TAB_GRID and GRID share "Grid".
Namespace Stock_Manage.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const ADDSTOCK_ADDBUTTON As String = "ADDSTOCK_ADDBUTTON"
    Public Const GRID_EDITSTOCK_MOVEBUTTON As String = "GRID_EDITSTOCK_MOVEBUTTON"
    Public Const GRID_EDITSTOCK_SCRAPBUTTON As String = "GRID_EDITSTOCK_SCRAPBUTTON"
    Public Const GRID_EDITSTOCK_CORRECTIONBUTTON As String = "GRID_EDITSTOCK_CORRECTIONBUTTON"
    Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"

End Module
End Namespace
