' Keeps module-wide cache handles for the editor's main data and its two combo box lists; IsValid
' reports whether they can still be reused, and it clears the first one it finds stale.
Namespace PurchaseOrderCreditLine.Editor

Module SCREENDATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem 
    Public Property CreditTypeIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductOptionIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        ' A missing main cache always fails, but a missing combo cache below is skipped.
        If CacheItem is Nothing Then Return False

        ' An item is stale when its data-layer cache is gone or its expiry has passed; an expiry
        ' equal to now already counts as expired.
        If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then 
            CacheItem = Nothing
            Return False
        End If


        ' Checks stop at the first stale item, so a later combo item is left unchecked until the
        ' next call.
        If CreditTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso 
		    (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CreditType_ByPurchaseOrderCreditLine.CacheExists(CreditTypeIDComboBox_CACHEITEM.CacheItemID) OrElse CreditTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then  
            CreditTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If ProductOptionIDComboBox_CACHEITEM IsNot Nothing AndAlso 
		    (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheExists(ProductOptionIDComboBox_CACHEITEM.CacheItemID) OrElse ProductOptionIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then  
            ProductOptionIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True
    End Function

End Module

End Namespace
