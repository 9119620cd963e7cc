' Holds the editor's "Main" tab key and two Main-tab button keys, one for address editing and one
' for the postcode map.
Option Explicit On
Option Strict On

Namespace Location.Editor
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"

#End Region

#Region "Control Constants"

    ' Main Tab
    Friend Const MAIN_EDITADDRESSBUTTON = "MAIN_EDITADDRESSBUTTON"
    Friend Const MAIN_EXTPOSTCODEMAPBUTTON = "MAIN_EXTPOSTCODEMAPBUTTON"

#End Region

  End Module
End Namespace
