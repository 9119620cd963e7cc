' Keeps string keys for three tabs, two grids and button keys, with each button value repeating
' its identifier.
Namespace Supplier.Details
Module Constants

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_CONTACT As String = "Contact"
    Public Const TAB_CONTACTLOG As String = "ContactLog"

    ''' <summary>
    ''' Each grid value is a tab value plus "Grid", built on "Contact" and "ContactLog".
    ''' </summary>
    Public Const CONTACTGRID As String = "ContactGrid"
    Public Const CONTACTLOGGRID As String = "ContactLogGrid"
    Public Const DELETEBUTTON As String = "DELETEBUTTON"

    ''' <summary>
    ''' The prefixes below are upper-cased tab or grid values, such as MAIN_ from "Main" and
    ''' CONTACTGRID_ from "ContactGrid".
    ''' </summary>
    Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"
    Public Const CONTACT_ADDCONTACTBUTTON As String = "CONTACT_ADDCONTACTBUTTON"
    Public Const CONTACTGRID_EDITCONTACTBUTTON As String = "CONTACTGRID_EDITCONTACTBUTTON"
    Public Const CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON As String = "CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON"
    Public Const CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON As String = "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON"

End Module
End Namespace
