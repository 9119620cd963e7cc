' Holds the editor's cached order record and its communication-type list for the whole screen.
' IsValid drops and rejects either cache once the data layer no longer holds it or its expiry time
' has passed. A missing list cache counts as valid.
Imports ZALRONOR.Common.DAL.Framework
Namespace PurchaseOrder_Process.Editor
Module SCREENDATA
  Public Property CacheItem As CacheItem
  Public Property CommTypeIDComboBox_CACHEITEM As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    If Not Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID) _
    OrElse CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
  If CommTypeIDComboBox_CACHEITEM Is Nothing Then Return True
      If Not Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheExists(CommTypeIDComboBox_CACHEITEM.CacheItemID) _
      OrElse CommTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        CommTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
   Return True 
  End Function
End Module
End Namespace
