' Holds string keys for filter data, two tabs, one grid and two buttons; TAB_GRID and GRID both
' equal "Grid".
Namespace Quote.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"
    Public Const ADDQUOTEBUTTON As String = "ADDQUOTEBUTTON"
    Public Const GRID_EDITQUOTEBUTTON As String = "GRID_EDITQUOTEBUTTON"

End Module
End Namespace
