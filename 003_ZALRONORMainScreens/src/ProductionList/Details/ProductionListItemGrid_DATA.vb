' Keeps the production list item grid's own cache item and four optional lookup cache items, and
' reports whether they are still usable. IsValid needs the main item to exist and to be current.
' Each lookup item is checked only when it is set. The first stale item found is cleared and False
' is returned, so items after it are not checked until the next call.
Namespace ProductionList.Details
Friend Module ProductionListItemGrid_DATA
#Region "VARIABLES"

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductOptionID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property StockLocationID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

#Region "FUNCTIONS"

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If
        ' VB's Or evaluates both sides, so CacheExists runs even when the expiry test alone
        ' already fails. An expiry exactly equal to Date.Now counts as expired.
        If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionListItem.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If
        ' A lookup item left as Nothing passes, so a grid whose lookups were never loaded can
        ' still be valid.
        If ProductTypeID_CACHEITEM IsNot Nothing Then
            If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID)) Or (ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ProductTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If ProductID_CACHEITEM IsNot Nothing Then
            If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID)) Or (ProductID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ProductID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If ProductOptionID_CACHEITEM IsNot Nothing Then
            If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductOption.CacheExists(ProductOptionID_CACHEITEM.CacheItemID)) Or (ProductOptionID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ProductOptionID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If StockLocationID_CACHEITEM IsNot Nothing Then
            If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID)) Or (StockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                StockLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' Reached only when the main item and every assigned lookup item exist in their caches and
        ' have not expired.
        Return True
    End Function

#End Region

End Module
End Namespace
