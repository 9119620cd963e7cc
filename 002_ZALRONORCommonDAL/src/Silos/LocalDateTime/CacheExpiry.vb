' Declares an empty cache-expiry class for this silo.
Namespace Silos.LocalDateTime
Public Class CacheExpiry
End Class
End Namespace
