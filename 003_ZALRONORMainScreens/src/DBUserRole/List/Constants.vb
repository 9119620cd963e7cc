' Defines this list screen's view-data key, its "Grid" tab key and grid control key, and two grid
' button keys: view and delete.
Option Explicit On
Option Strict On

Namespace DBUserRole.List
  Friend Module Constants

#Region "View Data"

    Friend Const FILTER_DATA = "FILTER_DATA"

#End Region

#Region "Tab Constants"

    Friend Const TAB_GRID = "Grid"

#End Region

#Region "Control Constants"

    Friend Const GRID = "Grid"

    ' Grid
    Friend Const GRID_VIEWDBUSERBUTTON = "GRID_VIEWDBUSERBUTTON"
    Friend Const GRID_DELETEBUTTON = "GRID_DELETEBUTTON"

#End Region

  End Module
End Namespace
