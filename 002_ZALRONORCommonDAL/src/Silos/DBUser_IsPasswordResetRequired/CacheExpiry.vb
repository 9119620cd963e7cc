' Declares an empty CacheExpiry class with no members.
Namespace Silos.DBUser_IsPasswordResetRequired
Public Class CacheExpiry

End Class
End Namespace
