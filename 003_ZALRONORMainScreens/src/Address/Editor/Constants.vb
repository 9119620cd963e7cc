' Holds the editor's "Main" tab key and one Main-tab button key, whose value is the same as its
' name.
Option Explicit On
Option Strict On

Namespace Address.Editor
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"

#End Region

#Region "Control Constants"

    ' Main Tab
    Friend Const MAIN_EXTPOSTCODEMAPBUTTON = "MAIN_EXTPOSTCODEMAPBUTTON"

#End Region

  End Module
End Namespace
