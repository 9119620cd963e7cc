' Declares an empty CacheExpiry class for the DBUserPermission silo.
Namespace Silos.DBUserPermission
    Public Class CacheExpiry
    End Class
End Namespace
