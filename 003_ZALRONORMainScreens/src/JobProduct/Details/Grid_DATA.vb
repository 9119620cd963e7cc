' Holds, in four modules, process-wide CacheItem references for several grids, each paired with an
' IsValid check that decides whether the cached data can still be used. IsValid first tests the
' main CacheItem against its data-layer cache and its expiry time, then tests any optional child
' items the same way. A failed test clears the reference that failed, so later calls return False
' at once until a new item is assigned. Because module members are shared, every caller in the
' process reads and clears the same references.
Option Explicit On
Option Strict On


Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.ObjectModel
Imports ZALRONOR.Common.Library

Namespace JobProduct.Details

    ''' <summary>
    ''' Tracks three cache items: the main job product item, a child job product item, and a product
    ''' option item.
    ''' </summary>
    Module Grid_DATA

        ''' <summary>
        ''' These backing fields start as Nothing, so IsValid returns False until CacheItem has been
        ''' set.
        ''' </summary>
        Private _CacheItem As CacheItem
        Private _ChildCacheItem As CacheItem
        Private _ProductOptionID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when the main item is present, still exists in its cache and has not
        ''' expired, and when each child item that is set passes the same test.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                ' Or does not short-circuit, so CacheExists runs even when the item has already
                ' expired. An expiry equal to Date.Now counts as expired. For example, an item
                ' expiring at 10:00:00 fails a check made at exactly 10:00:00.
                If Not RENNONOR.DataLayer.JobProduct.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    ' A child item that is Nothing is skipped and counts as valid. Only a child
                    ' that is set but stale makes the result False.
                    If Not ChildCacheItem Is Nothing Then
                        If Not RENNONOR.DataLayer.JobProductItem.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= Date.Now Then
                            ChildCacheItem = Nothing
                            Return False
                        End If
                    End If

                    ' When a child fails, only that child is cleared and the main CacheItem stays
                    ' set, so the next call checks the main item again.
                    If Not ProductOptionID_CACHEITEM Is Nothing Then
                        If Not RENNONOR.DataLayer.ProductOption.CacheExists(ProductOptionID_CACHEITEM.CacheItemID) Or ProductOptionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                            ProductOptionID_CACHEITEM = Nothing
                            Return False
                        End If
                    End If

                    ' Reached only when the main item passed and neither child reference failed
                    ' its check.
                    Return True

                End If

            End If

        End Function

        ''' <summary>
        ''' These are plain wrappers with no checks, so assigning a new item replaces the old one
        ''' without validating it.
        ''' </summary>
        Public Property CacheItem As CacheItem
            Get
                Return _CacheItem
            End Get
            Set(value As CacheItem)
                _CacheItem = value
            End Set
        End Property

        Public Property ChildCacheItem As CacheItem
            Get
                Return _ChildCacheItem
            End Get
            Set(value As CacheItem)
                _ChildCacheItem = value
            End Set
        End Property

        Public Property ProductOptionID_CACHEITEM As CacheItem
            Get
                Return _ProductOptionID_CACHEITEM
            End Get
            Set(value As CacheItem)
                _ProductOptionID_CACHEITEM = value
            End Set
        End Property


    End Module

    ''' <summary>
    ''' Follows the same pattern as Grid_DATA, but the main item is checked against the
    ''' JobProduct_Total cache and its one child against the ProductionListItem cache.
    ''' </summary>
    Module JobProduct_TotalGrid_DATA

        Private _CacheItem As CacheItem
        Private _ChildCacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                ' Both sides of Or are evaluated here as well. A stale main item is cleared before
                ' any child is looked at, so a stale child is left in place until a later call.
                If Not RENNONOR.DataLayer.JobProduct_Total.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    If Not ChildCacheItem Is Nothing Then
                        If Not RENNONOR.DataLayer.ProductionListItem.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= Date.Now Then
                            ChildCacheItem = Nothing
                            Return False
                        End If
                    End If

                    Return True
                End If
            End If

        End Function

        Public Property CacheItem As CacheItem
            Get
                Return _CacheItem
            End Get
            Set(value As CacheItem)
                _CacheItem = value
            End Set
        End Property

        Public Property ChildCacheItem As CacheItem
            Get
                Return _ChildCacheItem
            End Get
            Set(value As CacheItem)
                _ChildCacheItem = value
            End Set
        End Property

    End Module

    ''' <summary>
    ''' Tracks one item with no children, so IsValid depends only on the StockAllocation cache and
    ''' the item's expiry.
    ''' </summary>
    Module StockAllocationGrid_DATA

        Private _CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.StockAllocation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If

        End Function

        Public Property CacheItem As CacheItem
            Get
                Return _CacheItem
            End Get
            Set(value As CacheItem)
                _CacheItem = value
            End Set
        End Property

    End Module

    ''' <summary>
    ''' Checks its item against the JobProduct_Total cache, the same cache used by
    ''' JobProduct_TotalGrid_DATA's main item, but it holds its own separate reference.
    ''' </summary>
    Module BOMCostingGrid_DATA

        Private _CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                ' Clearing this reference does not affect the CacheItem held by
                ' JobProduct_TotalGrid_DATA, even though both are checked against the same cache.
                If Not RENNONOR.DataLayer.JobProduct_Total.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If

        End Function

        Public Property CacheItem As CacheItem
            Get
                Return _CacheItem
            End Get
            Set(value As CacheItem)
                _CacheItem = value
            End Set
        End Property

    End Module

End Namespace
