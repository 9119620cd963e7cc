' An empty hook: calling ExpireProcessRelatedCache here clears nothing.
Namespace Silos.DBUser_SqlLoginAgentPassword
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
    End Sub
End Class
End Namespace
