' Declares the expiry hook that Execute invokes after every run.
Namespace Silos.SQLRoleMember_AddAll
Public Class CacheExpiry

	Public Shared Sub ExpireProcessRelatedCache()
	End Sub
End Class
End Namespace
