' Holds string keys for filter data, two tabs and one grid, with no button keys.
Namespace Stock_Movement.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_REPORT As String = "Report"

    Public Const GRID As String = "Grid"

End Module
End Namespace
