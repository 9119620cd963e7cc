' Defines this list screen's view-data key, its "Grid" tab key and grid control key, and a single
' grid edit-button key.
Option Explicit On
Option Strict On

Namespace EventLog.List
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
    Friend Const GRID_EDITEVENTLOGBUTTON = "GRID_EDITEVENTLOGBUTTON"

#End Region

  End Module
End Namespace
