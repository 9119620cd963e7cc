' Keeps module-wide cache handles for the job product editor: one for the screen's own data and
' one each for the product type, product and product option combo boxes. IsValid checks them in
' that order and clears the first stale handle it finds, so a False result tells the caller that
' at least one set of data must be loaded again.
Imports ZALRONOR.Common

Namespace JobProduct.Editor
    Module SCREENDATA
        Public Property CacheItem As Common.DAL.Framework.CacheItem
        Public Property ProductTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property ProductIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property ProductOptionIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            ' Without the main handle the screen has nothing to show, so it is invalid whatever
            ' state the combo handles are in.
            If CacheItem Is Nothing Then Return False


            ' Or does not short-circuit, so CacheExists is called even when the expiry has already
            ' passed. Either failure clears the handle before reporting the screen as invalid.
            If Not Helpers.RENNONOR.DataLayer.JobProduct.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If


            ' Combo handles are optional and a Nothing one is skipped. Checking stops at the first
            ' stale handle, so the handles after it are not looked at until the next call.
            If ProductTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeIDComboBox_CACHEITEM.CacheItemID) Or ProductTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProductIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) Or ProductIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProductOptionIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.ProductOption.CacheExists(ProductOptionIDComboBox_CACHEITEM.CacheItemID) Or ProductOptionIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductOptionIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module
End Namespace
