' Declares an empty class; this silo's expiry happens inside API.Get.
Namespace Silos.RemoteServer_UpdateScript

    Public Class CacheExpiry

    End Class

End Namespace
