' Holds the editor's "Main" tab key and one Main-tab address button key, whose value is its own
' name.
Option Explicit On
Option Strict On

Namespace Contact.Editor
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"

#End Region

#Region "Control Constants"

    ' Main Tab
    Friend Const MAIN_EDITADDRESSBUTTON = "MAIN_EDITADDRESSBUTTON"

#End Region

  End Module
End Namespace
