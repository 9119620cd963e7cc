' Defines this list screen's view-data key, two tab keys ("Grid" and "Report"), the grid control
' key, and the add and edit button keys.
Option Explicit On
Option Strict On

Namespace Client.List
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
    Friend Const ADDCLIENTBUTTON = "ADDCLIENTBUTTON"

    ' Grid
    Friend Const GRID_EDITCLIENTBUTTON = "GRID_EDITCLIENTBUTTON"

#End Region

  End Module
End Namespace
