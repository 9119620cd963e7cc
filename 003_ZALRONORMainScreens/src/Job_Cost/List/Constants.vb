' Defines this list screen's view-data key, its "Grid" and "Report" tab keys, and the grid control
' key.
Option Explicit On
Option Strict On

Namespace Job_Cost.List
  Friend Module Constants

#Region "View Data"

    Friend Const FILTER_DATA = "FILTER_DATA"

#End Region

#Region "Tab Constants"

    Friend Const TAB_GRID = "Grid"
    Friend Const TAB_REPORT = "Report"

#End Region

#Region "Control Constants"

    Friend Const GRID = "Grid"

#End Region

  End Module
End Namespace
