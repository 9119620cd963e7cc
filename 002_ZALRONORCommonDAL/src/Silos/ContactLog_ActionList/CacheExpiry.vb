' Declares the CacheExpiry class, which gains no members here.
Namespace Silos.ContactLog_ActionList
Public Class CacheExpiry
End Class

End Namespace
