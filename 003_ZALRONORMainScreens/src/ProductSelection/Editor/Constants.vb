' Declares one string constant, TAB_MAIN, whose value is "Main".
Namespace ProductSelection.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
