' Declares one friend-scoped string constant naming this editor's main tab.
Namespace Login_TwoFactorValidate.Editor
    Friend Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
