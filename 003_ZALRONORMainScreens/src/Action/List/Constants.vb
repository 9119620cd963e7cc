' Defines the string keys for this list screen: a view-data key, the grid tab key, the grid
' control key, and keys for header and grid buttons. Each button key's value is its own name.
Option Explicit On
Option Strict On

Namespace Action.List
  Friend Module Constants

#Region "View Data"

    Friend Const FILTER_DATA = "FILTER_DATA"

#End Region

#Region "Tab Constants"

    Friend Const TAB_GRID = "Grid"

#End Region

#Region "Control Constants"

    ''' <summary>
    ''' Has the same value as TAB_GRID, but tab keys and control keys are kept as separate
    ''' constants.
    ''' </summary>
    Friend Const GRID = "Grid"

    ' Header Buttons
    Friend Const ADDCONTACTLOG_CLIENTBUTTON = "ADDCONTACTLOG_CLIENTBUTTON"
    Friend Const ADDCONTACTLOG_SUPPLIERBUTTON = "ADDCONTACTLOG_SUPPLIERBUTTON"

    ' Grid
    Friend Const GRID_EDITCONTACTLOG_CLIENTBUTTON = "GRID_EDITCONTACTLOG_CLIENTBUTTON"
    Friend Const GRID_EDITCONTACTLOG_SUPPLIERBUTTON = "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"
    Friend Const GRID_EDITCLIENTBUTTON = "GRID_EDITCLIENTBUTTON"
    Friend Const GRID_EDITSUPPLIERBUTTON = "GRID_EDITSUPPLIERBUTTON"



#End Region

  End Module
End Namespace
