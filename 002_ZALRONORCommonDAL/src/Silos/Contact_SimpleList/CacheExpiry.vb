' Declares an empty CacheExpiry class with no members or behaviour.
Imports ZALRONOR.Common.Helpers

Namespace Silos.Contact_SimpleList
Public Class CacheExpiry

End Class
End Namespace
