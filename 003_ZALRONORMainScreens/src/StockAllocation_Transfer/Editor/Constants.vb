' Declares one string constant, TAB_MAIN, whose value is "Main".
Namespace StockAllocation_Transfer.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
