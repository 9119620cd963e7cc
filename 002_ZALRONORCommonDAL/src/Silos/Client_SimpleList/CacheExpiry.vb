' Declares an empty CacheExpiry class for the simple client list.
Namespace Silos.Client_SimpleList
    Public Class CacheExpiry

    End Class
End Namespace
