' Declares an empty CacheExpiry class for the ServerEdition namespace.
Namespace Silos.ServerEdition
Public Class CacheExpiry

End Class
End Namespace
