' Declares an empty class with no members in this namespace.
Namespace Silos.PurchaseOrderLine_Analysis
Public Class CacheExpiry

End Class
End Namespace
