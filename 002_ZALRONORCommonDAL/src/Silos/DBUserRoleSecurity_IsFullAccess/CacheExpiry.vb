' Declares CacheExpiry for the full-access silo, with no members.
Namespace Silos.DBUserRoleSecurity_IsFullAccess
Public Class CacheExpiry

End Class
End Namespace
