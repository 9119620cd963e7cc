' Names the USERNAME column as a public field that can be reassigned.
Namespace Silos.SQLUser_Invalid

    Public Module Fields

        Public USERNAME As String = "USERNAME"

    End Module

End Namespace
