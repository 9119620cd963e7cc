' Holds this silo's field name strings, each equal to its identifier.
Namespace Silos.DBWebCacheExpiry

    Public Module Fields
        Public PROCID As String = "PROCID"
    End Module

End Namespace
