' Holds the HOUROFDAY field-name string as a shared module variable.
Namespace Silos.HourOfDay
    Public Module Fields
        Public HOUROFDAY As String = "HOUROFDAY"
    End Module
End Namespace
