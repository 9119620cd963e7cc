' Holds the cache items behind the location editor screen and checks that they can still be used,
' dropping any that the data layer no longer has or that have expired.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Location.Editor
Friend Module SCREENDATA
#Region "Properties"

    Public Property CacheItem As DAL.Framework.CacheItem

    Public Property DefaultStockLocationIDComboBox_CACHEITEM As DAL.Framework.CacheItem

#End Region

#Region "Functions"

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' A stale item is set to Nothing, so later calls fail at the first check.
        If DataLayer.Location.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' The stock location combo cache is optional; if it is set but missing or expired, it is
        ' cleared and the screen data counts as invalid.
        If DefaultStockLocationIDComboBox_CACHEITEM IsNot Nothing Then
            If DataLayer.StockLocation.CacheExists(DefaultStockLocationIDComboBox_CACHEITEM.CacheItemID) = False Or DefaultStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DefaultStockLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

#End Region
End Module
End Namespace
