' Holds the field name LOCALDATETIME as a public module-level string.
Namespace Silos.LocalDateTime
Public Module Fields
    Public LOCALDATETIME As String = "LOCALDATETIME"
End Module
End Namespace
