' Declares an empty class in this namespace, with no members.
Namespace Silos.SQLRole_Inactive
Public Class CacheExpiry


End Class
End Namespace
