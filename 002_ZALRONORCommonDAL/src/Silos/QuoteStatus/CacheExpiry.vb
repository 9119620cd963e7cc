' An empty class: QuoteStatus declares no cache-expiry rules of its own.
Imports ZALRONOR.Common.DAL.Framework
Namespace Silos.QuoteStatus
    Public Class CacheExpiry
    End Class
End Namespace
