' Exposes the text "SYSDATE" as a shared module-level string that callers in this namespace can
' use.
Namespace Silos.SysDate
    Public Module Fields
        Public SYSDATE As String = "SYSDATE"
    End Module
End Namespace
