' Both hooks run after every Save and Delete; their bodies are empty.
Namespace Silos.DBWebCacheExpiry

  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()

    End Sub

  End Class


End Namespace
