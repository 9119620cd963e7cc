' Declares an empty CacheExpiry class; nothing is expired from here.
Namespace Silos.Job_CostSummary
    Public Class CacheExpiry
    End Class
End Namespace
