' Declares an expiry hook that Execute calls after each run.
Namespace Silos.SQLRoleAll
Public Class CacheExpiry

	Public Shared Sub ExpireProcessRelatedCache()
	End Sub
End Class
End Namespace
