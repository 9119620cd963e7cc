Namespace Silos.DimensionType


    Partial Public Class CacheExpiry

    End Class

End Namespace
