' Declares an empty class that holds no members or behaviour.
Namespace Silos.Location_List
  Public Class CacheExpiry

  End Class
End Namespace
