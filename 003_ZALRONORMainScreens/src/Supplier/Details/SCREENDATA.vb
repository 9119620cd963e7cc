Namespace Supplier.Details
Module SCREENDATA
  Public Property CacheItem as ZALRONOR.Common.DAL.Framework.CacheItem
  Public Property SupplierTypeIDComboBox_CACHEITEM as ZALRONOR.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Valid only while the main cache entry exists and expires later than now; an expiry equal to
  ''' now counts as expired.
  ''' </summary>
  Public Function IsValid() As Boolean

    If _CacheItem Is Nothing Then
      Return False
    ElseIf (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheExists(CacheItem.CacheItemID)) _
      Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
      'Some sort of issue with the cache, mark it invalid and tell our client
      _CacheItem = Nothing
      Return False
    ElseIf Not _SupplierTypeIDComboBox_CACHEITEM Is Nothing Then
      If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierType.CacheExists(SupplierTypeIDComboBox_CACHEITEM.CacheItemID)) _
        Or DateTime.Compare(SupplierTypeIDComboBox_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
        'Some sort of issue with the cache, mark it invalid and tell our client
        _SupplierTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If
    Return True

  End Function
End Module
End Namespace
