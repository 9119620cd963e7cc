' Holds the cache handles shared by the editor: DataBinder reads CacheItem and stores the supplier
' list. IsValid checks that both are still present and unexpired.
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace PurchaseOrder.Editor
Friend Module SCREENDATA


  Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
  Property SupplierIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' A stale handle is cleared before returning False. A missing supplier handle still counts as
  ''' valid.
  ''' </summary>
  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    ElseIf Not DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    ElseIf SupplierIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Supplier_SimpleList.CacheExists(SupplierIDComboBox_CACHEITEM.CacheItemID) Or SupplierIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
      SupplierIDComboBox_CACHEITEM = Nothing
      Return False
    End If

    Return True

  End Function

End Module
End Namespace
