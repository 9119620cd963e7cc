' Empty hook: ExpireProcessRelatedCache is called by Execute but clears nothing.
Namespace Silos.RefreshViews

Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()
  End Sub

End Class

End Namespace
