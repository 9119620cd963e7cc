' Holds an empty expiry hook; stock corrections invalidate no cached datasets.
Namespace Silos.Movement_StockCorrection
' TI-1321
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
        End Sub

    End Class

End Namespace
