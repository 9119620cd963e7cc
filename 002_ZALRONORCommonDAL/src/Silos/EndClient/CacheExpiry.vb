Namespace Silos.EndClient
Public Class CacheExpiry

  ''' <summary>
  ''' Clears nothing for now, so cached end client results are only dropped when their expiry time
  ''' passes.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
  End Sub

  Public Shared Sub ExpireDeleteRelatedCache()
    ' Delete follows the same rule as save, so the two cannot drift apart.
    ExpireSaveRelatedCache()
  End Sub

End Class
End Namespace
