' Declares an empty class in this namespace, with no members.
Namespace Silos.SQLUser_IsMissing
Public Class CacheExpiry


End Class
End Namespace
