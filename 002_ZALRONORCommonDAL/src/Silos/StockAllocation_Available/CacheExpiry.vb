' Declares an empty CacheExpiry class with no members.
Namespace Silos.StockAllocation_Available
Public Class CacheExpiry
End Class
End Namespace
