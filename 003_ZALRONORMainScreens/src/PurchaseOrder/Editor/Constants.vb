' Declares one string constant, TAB_MAIN, with the value "Main".
Namespace PurchaseOrder.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
