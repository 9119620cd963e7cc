' Declares an empty CacheExpiry class for this silo.
Namespace Silos.DeliveryStatus


    Public Class CacheExpiry

    End Class

End Namespace
