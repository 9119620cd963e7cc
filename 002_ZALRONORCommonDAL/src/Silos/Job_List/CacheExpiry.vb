' Declares an empty CacheExpiry class in this namespace, with no members.
Namespace Silos.Job_List
Public Class CacheExpiry

End Class
End Namespace
