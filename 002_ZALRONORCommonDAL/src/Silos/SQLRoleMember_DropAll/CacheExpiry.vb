' Declares the expiry hook called after each Execute.
Namespace Silos.SQLRoleMember_DropAll
Public Class CacheExpiry

	Public Shared Sub ExpireProcessRelatedCache()
	End Sub
End Class
End Namespace
