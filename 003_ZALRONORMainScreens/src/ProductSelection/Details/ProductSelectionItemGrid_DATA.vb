' Decides whether the cached data behind the product selection item grid is still usable, using
' module-wide properties shared by every caller. IsValid checks the main entry first and then each
' optional lookup entry in a fixed order. The first entry that has left its data layer cache or
' has expired is set to Nothing, and the check returns False at once without looking at the rest.
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.DAL.Framework

Namespace ProductSelection.Details

    Friend Module ProductSelectionItemGrid_DATA

        ''' <summary>   Caches the screen's UI Dataset. </summary>
        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductID_CACHEITEM As CacheItem
        Public Property ProductOptionID_CACHEITEM As CacheItem

        ''' <summary>   Determines is the UI Dataset Is Ok. </summary>
        ''' <returns>   <c>true</c> if the UI Dataset is Still Valid, <c>false</c> otherwise. </returns>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or evaluates both sides, so ExpiryDateTime is read even when the cache entry is
            ' gone. An expiry equal to the current time already counts as stale.
            If Not DataLayer.ProductSelectionItem.CacheExists(CacheItem.CacheItemID) Or
               CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' With the reference cleared, later calls return False at the Nothing check until
                ' a caller stores a fresh entry.
                CacheItem = Nothing
                Return False
            End If

            ' Lookup entries are optional: Nothing counts as valid, and a present entry is checked
            ' against the ProductType cache.
            If ProductTypeID_CACHEITEM IsNot Nothing Then
                If Not DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or
                    ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Checked only after the product type entry has passed.
            If ProductID_CACHEITEM IsNot Nothing Then
                If Not DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or
                    ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProductOptionID_CACHEITEM IsNot Nothing Then
                If Not DataLayer.ProductOption.CacheExists(ProductOptionID_CACHEITEM.CacheItemID) Or
                    ProductOptionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductOptionID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function
    End Module
End Namespace
