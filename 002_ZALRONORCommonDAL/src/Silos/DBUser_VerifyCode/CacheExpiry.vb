' Empty expiry hook: verifying a code clears no cached lists.
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBUser_VerifyCode
    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
        End Sub
    End Class
End Namespace
