' Declares a class with no members in the movement-type namespace.
Namespace Silos.MovementType
Public Class CacheExpiry
End Class
End Namespace
