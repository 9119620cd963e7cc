' Clears the caches a contact-log delete can leave stale: clients and suppliers with their lists,
' plus the contact-log caches, and flags menu counts for refresh. ContactLog.API.Delete calls it
' whether or not the delete succeeded.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog
Public Class CacheExpiry
  Public Shared Sub ExpireDeleteRelatedCache()
    RENNONOR.DataLayer.Client.CacheItemList.Clear()
    RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
    RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
    RENNONOR.IsRefreshMenuCount = True
    RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
    RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
    RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
  End Sub  
End Class
End Namespace
