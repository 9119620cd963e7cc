' Keeps shared cache handles for the product details screen: one for the main product data, plus
' optional handles for the stock location and product type combo box lists. IsValid checks the
' main handle first, then each combo handle that is set, and fails on the first stale one.
Option Explicit On
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Product.Details

  Friend Module SCREENDATA


    Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property DefaultStockLocationIDComboBox_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property ProductTypeIDComboBox_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False

      ' A handle is stale when the data layer no longer has its cache entry or its expiry time has
      ' passed; an expiry equal to the current time counts as expired.
      If RENNONOR.DataLayer.Product.CacheExists(CacheItem.CacheItemID) = False Or _
        CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If


      ' An unset combo handle passes, but a stale one is cleared and fails the whole check, so the
      ' handles after it are not checked on this call.
      If DefaultStockLocationIDComboBox_CACHEITEM IsNot Nothing Then
        If RENNONOR.DataLayer.StockLocation.CacheExists(DefaultStockLocationIDComboBox_CACHEITEM.CacheItemID) = False Or _
          DefaultStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          DefaultStockLocationIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If ProductTypeIDComboBox_CACHEITEM IsNot Nothing Then
        If RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeIDComboBox_CACHEITEM.CacheItemID) = False Or _
          ProductTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          ProductTypeIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function
  End Module

End Namespace
