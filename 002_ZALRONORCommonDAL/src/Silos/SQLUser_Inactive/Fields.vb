' Exposes one string field, USERNAME, whose value matches its own name.
Namespace Silos.SQLUser_Inactive
Public Module Fields

    '' SQLUser_Inactive
    Public USERNAME As String = "USERNAME"


End Module
End Namespace
