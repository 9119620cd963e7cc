' Exposes one string field, USERNAME, whose value matches its own name.
Namespace Silos.SQLUser_IsMissing
Public Module Fields

    '' SQLUser_IsMissing
    Public USERNAME As String = "USERNAME"


End Module
End Namespace
