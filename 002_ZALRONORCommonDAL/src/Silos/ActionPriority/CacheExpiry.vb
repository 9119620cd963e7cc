' Declares an empty CacheExpiry class for ActionPriority.
Namespace Silos.ActionPriority
  Public Class CacheExpiry

  End Class
End Namespace
