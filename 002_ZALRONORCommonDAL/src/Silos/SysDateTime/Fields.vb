' Exposes the text "SYSDATETIME" as a shared module-level string that callers in this namespace
' can use.
Namespace Silos.SysDateTime
    Public Module Fields
        Public SYSDATETIME As String = "SYSDATETIME"
    End Module
End Namespace
