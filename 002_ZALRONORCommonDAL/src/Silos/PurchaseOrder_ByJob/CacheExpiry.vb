' Declares a CacheExpiry class with no members in this namespace.
Namespace Silos.PurchaseOrder_ByJob

    Public Class CacheExpiry

    End Class

End Namespace
