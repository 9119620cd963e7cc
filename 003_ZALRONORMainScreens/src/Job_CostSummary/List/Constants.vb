' Defines this list screen's view-data key, its "Grid" and "Report" tab keys, the grid control
' key, and one grid view-button key.
Option Explicit On
Option Strict On

Namespace Job_CostSummary.List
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

#Region "Grid"

    ''' <summary>
    ''' Sits in its own region but still follows the GRID_ prefix of the grid control key.
    ''' </summary>
    Friend Const GRID_VIEWJOB_COSTBUTTON = "GRID_VIEWJOB_COSTBUTTON"

#End Region

  End Module
End Namespace
