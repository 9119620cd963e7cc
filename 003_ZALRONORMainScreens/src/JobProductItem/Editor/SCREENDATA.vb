' Holds module-wide cache entries for the editor and checks that they still exist and have not
' expired, clearing any entry that fails.
Namespace JobProductItem.Editor
    Friend Module SCREENDATA

        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ProductOptionIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' CacheItem is known to be non-null here, so reading ExpiryDateTime is fine even
            ' though Or evaluates both sides.
            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.JobProductItem.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                CacheItem = Nothing
                Return False
            End If
            ' The option cache is optional: Nothing passes, while a stale entry is cleared and
            ' fails once, so the next call can pass.
            If Not ProductOptionIDComboBox_CACHEITEM Is Nothing Then
                If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheExists(ProductOptionIDComboBox_CACHEITEM.CacheItemID) Or (ProductOptionIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ProductOptionIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function
    End Module
End Namespace
