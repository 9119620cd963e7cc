' Supplies the expiry hook the API calls after each run; it clears nothing.
Namespace Silos.DBUser_ValidateCode


Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()
  End Sub

End Class

End Namespace
