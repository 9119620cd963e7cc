' Defines the keys for the Job details screen: four tab keys, two grid ids, header button keys,
' Main-tab button keys, and one delete key per grid.
Option Explicit On
Option Strict On

Namespace Job.Details
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"

    Friend Const TAB_JOBITEM = "JobItem"
    Friend Const TAB_JOBOPTION = "JobOption"
    Friend Const TAB_JOBCARD = "JobCard"

#End Region

#Region "Control Constants"

    ''' <summary>
    ''' Each grid id is its tab's value plus "Grid": "JobItem" gives "JobItemGrid", and "JobOption"
    ''' gives "JobOptionGrid".
    ''' </summary>
    Friend Const JOBITEMGRID = "JobItemGrid"
    Friend Const JOBOPTIONGRID = "JobOptionGrid"

    ' Header Buttons
    Friend Const MARKASCOMPLETEBUTTON = "MARKASCOMPLETEBUTTON"
    Friend Const CANCELJOBBUTTON = "CANCELJOBBUTTON"
    Friend Const DELETEBUTTON = "DELETEBUTTON"
    Friend Const EDITJOB_COPYBUTTON = "EDITJOB_COPYBUTTON"


    ' Main Tab
    Friend Const MAIN_EDITQUOTEBUTTON = "MAIN_EDITQUOTEBUTTON"
    Friend Const MAIN_FILELOCATIONSELECTORBUTTON = "MAIN_FILELOCATIONSELECTORBUTTON"

    Friend Const MAIN_EXTVIEWFILEFOLDERBUTTON = "MAIN_EXTVIEWFILEFOLDERBUTTON"
    Friend Const MAIN_VIEWJOBPRODUCTBUTTON = "MAIN_VIEWJOBPRODUCTBUTTON"

    ' Grids
    Friend Const JOBITEMGRID_DELETEBUTTON = "JOBITEMGRID_DELETEBUTTON"
    ''' <summary>
    ''' Each delete key carries its grid's name as a prefix, so the two grids' delete buttons get
    ''' different keys.
    ''' </summary>
    Friend Const JOBOPTIONGRID_DELETEBUTTON = "JOBOPTIONGRID_DELETEBUTTON"

#End Region

  End Module
End Namespace
