' Declares an empty class; it clears no caches.
Namespace Silos.DBUser_IsAllPasswordResetEmailPending
    Public Class CacheExpiry

    End Class
End Namespace
