' Declares a single string constant, TAB_MAIN, whose value is "Main".
Namespace Login_Instance.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
