' Declares an empty CacheExpiry class with no members or behaviour.
Imports ZALRONOR.Common.Helpers

Namespace Silos.CostType
Public Class CacheExpiry

End Class
End Namespace
