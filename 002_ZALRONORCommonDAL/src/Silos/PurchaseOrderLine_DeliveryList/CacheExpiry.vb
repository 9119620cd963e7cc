' Declares a memberless CacheExpiry class inside the PurchaseOrderLine_DeliveryList silo
' namespace.
Namespace Silos.PurchaseOrderLine_DeliveryList
Public Class CacheExpiry
End Class
End Namespace
