' Defines the keys for this details screen: three tab keys, two grid ids, and button keys for the
' header, the tabs and each grid. Control key names are prefixed with the tab or grid they belong
' to.
Option Explicit On
Option Strict On

Namespace Client.Details
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"
    Friend Const TAB_CONTACT = "Contact"
    Friend Const TAB_CONTACTLOG = "ContactLog"

#End Region

#Region "Control Constants"

    ''' <summary>
    ''' Each grid id is its tab's value plus "Grid": TAB_CONTACT "Contact" gives "ContactGrid", and
    ''' TAB_CONTACTLOG "ContactLog" gives "ContactLogGrid".
    ''' </summary>
    Friend Const CONTACTGRID = "ContactGrid"
    Friend Const CONTACTLOGGRID = "ContactLogGrid"

    ' Header Buttons
    Friend Const DELETEBUTTON = "DELETEBUTTON"

    ' Main Tab
    Friend Const MAIN_EDITADDRESSBUTTON = "MAIN_EDITADDRESSBUTTON"

    ' Contact Tab
    Friend Const CONTACT_ADDCONTACTBUTTON = "CONTACT_ADDCONTACTBUTTON"

    Friend Const CONTACTGRID_EDITCONTACTBUTTON = "CONTACTGRID_EDITCONTACTBUTTON"
    Friend Const CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON = "CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON"
    Friend Const CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON = "CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON"

#End Region

  End Module
End Namespace
