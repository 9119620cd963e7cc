' Holds the single tab key, "Main", used by this editor screen.
Option Explicit On
Option Strict On

Namespace JobProductItem.Editor
  Friend Module Constants

#Region "Tab Constants"

    Friend Const TAB_MAIN = "Main"

#End Region

  End Module
End Namespace
