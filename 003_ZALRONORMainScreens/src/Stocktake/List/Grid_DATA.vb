' Keeps one module-wide cache entry and reports whether it is still usable, clearing it when
' stale.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Namespace Stocktake.List
Friend Module Grid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' An expiry equal to now counts as expired; clearing it makes later calls fail at the
        ' Nothing check.
        If ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function
End Module
End Namespace
