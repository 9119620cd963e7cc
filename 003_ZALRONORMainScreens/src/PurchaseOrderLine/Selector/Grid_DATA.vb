' Holds one shared cache handle for the selector grid's search data and checks whether it can
' still be used, dropping it once it is missing or expired.
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderLine
Namespace Selector
Friend Module Grid_DATA
    Private _CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
        Get
            Return _CacheItem
        End Get
        Set(value As ZALRONOR.Common.DAL.Framework.CacheItem)
            _CacheItem = value
        End Set
    End Property
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Or evaluates both sides, so CacheExists is called even when the entry has already
        ' expired; an expiry equal to Date.Now counts as expired because Compare returns 0.
        If DataLayer.PurchaseOrderLine_Search.CacheExists(CacheItem.CacheItemID) = False Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function
End Module
End Namespace
End Namespace
