' Has the same names and values as the ContactLog_Client.Editor keys; the separate namespace keeps
' the two modules from colliding.
Option Explicit On
Option Strict On

Namespace ContactLog_Supplier.Editor
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"

#End Region

#Region "Control Constants"

    ' Main Tab
    Friend Const MAIN_COMPLETECONTACTLOGBUTTON = "MAIN_COMPLETECONTACTLOGBUTTON"

#End Region

  End Module
End Namespace
