' Holds an empty expiry hook; stock adds invalidate no cached datasets.
Namespace Silos.Movement_StockAdd
' TI-1321
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
        End Sub

    End Class

End Namespace
