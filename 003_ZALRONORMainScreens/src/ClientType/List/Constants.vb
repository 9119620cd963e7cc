' Holds the grid tab key and the grid control key, both "Grid", plus the key for the grid's delete
' button.
Option Explicit On
Option Strict On

Namespace ClientType.List
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_GRID = "Grid"

#End Region

#Region "Control Constants"

    Friend Const GRID = "Grid"

    ' Grid
    Friend Const GRID_DELETEBUTTON = "GRID_DELETEBUTTON"

#End Region

  End Module
End Namespace
