' Declares an empty CacheExpiry class; with no members, it clears no cache and keeps no state.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrder_RecipientList
Public Class CacheExpiry

End Class
End Namespace
