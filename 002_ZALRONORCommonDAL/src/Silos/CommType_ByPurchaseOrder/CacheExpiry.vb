Namespace Silos.CommType_ByPurchaseOrder
''' <summary>
''' Declares no members; expiry for this silo happens in API.Get.
''' </summary>
Public Class CacheExpiry
	' nothing necessary here
End Class
End Namespace
