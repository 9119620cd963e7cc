' Holds the module-wide cache handle for this grid's list data. IsValid returns False when it is
' missing, no longer held by the data layer, or expired, and clears a stale handle.
Imports ZALRONOR.Common.Helpers

Namespace JobProduct.Details
Friend Module BOMSignOutGrid_DATA

#Region "List Data"

#Region "CACHEITEM"

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An expiry time equal to Date.Now already counts as expired.
        If RENNONOR.DataLayer.JobProduct_Total.CacheExists(CacheItem.CacheItemID) = False _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

#End Region

#End Region

End Module
End Namespace
