' Defines this list screen's view-data key, its "Grid" and "Report" tab keys, the grid control
' key, one header add-button key and two grid button keys. Each button key equals its own name.
Option Explicit On
Option Strict On

Namespace DBUser.List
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

    ' Header Buttons
    Friend Const ADDDBUSERBUTTON = "ADDDBUSERBUTTON"

    ' Grid
    Friend Const GRID_RESETPASSWORDBUTTON = "GRID_RESETPASSWORDBUTTON"
    Friend Const GRID_EDITDBUSERBUTTON = "GRID_EDITDBUSERBUTTON"

#End Region

  End Module
End Namespace
