' Declares the CacheExpiry class, which has no members.
Namespace Silos.Product_SimpleList
	Public Class CacheExpiry


	End Class
End Namespace
