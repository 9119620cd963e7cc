' Holds the cache expiry hook called after the drop-all-functions procedure; its body clears
' nothing.
Namespace Silos.DropAllFunctions
Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()
  End Sub

End Class
End Namespace
