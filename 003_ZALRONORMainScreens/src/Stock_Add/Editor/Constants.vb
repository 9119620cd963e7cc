' Declares a single string constant, TAB_MAIN, with the value "Main".
Namespace Stock_Add.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
