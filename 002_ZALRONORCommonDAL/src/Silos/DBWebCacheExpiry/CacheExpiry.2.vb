Namespace Silos.DBWebCacheExpiry


    Partial Public Class CacheExpiry

    End Class

End Namespace
