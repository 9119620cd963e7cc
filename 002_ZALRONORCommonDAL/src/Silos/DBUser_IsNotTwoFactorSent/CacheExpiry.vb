' Declares an empty CacheExpiry class for this silo.
Namespace Silos.DBUser_IsNotTwoFactorSent
	Public Class CacheExpiry
	End Class
End Namespace
