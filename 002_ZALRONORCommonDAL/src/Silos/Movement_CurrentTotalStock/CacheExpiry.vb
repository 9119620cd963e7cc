' Declares an empty CacheExpiry class for this silo.
Namespace Silos.Movement_CurrentTotalStock
Public Class CacheExpiry
End Class
End Namespace
