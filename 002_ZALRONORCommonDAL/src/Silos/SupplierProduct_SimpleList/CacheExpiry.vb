' The class is empty; the batch price CacheExpiry clears this silo's cache.
Namespace Silos.SupplierProduct_SimpleList
Public Class CacheExpiry

End Class
End Namespace
