' Declares the CacheExpiry class for production list types; the class has no members.
Namespace Silos.ProductionListType
    Public Class CacheExpiry
    End Class
End Namespace
