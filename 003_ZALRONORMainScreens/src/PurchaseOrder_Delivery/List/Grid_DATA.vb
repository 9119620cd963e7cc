Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrder_Delivery.List
    Friend Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Property ChildCacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                'Shared data should always be stored in a database cache so it is shared amongst all users. 
                'Once the cache item has been created the IsValid function is used to check that all expectations
                'set up at the time of creation remain valid and controls that are bound to this grid remain valid.
                If Not DataLayer.PurchaseOrder_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    ' Clearing the reference makes later calls fail at the first check until a new
                    ' cache item is assigned.
                    CacheItem = Nothing
                    Return False
                End If
            End If

            ' A missing child cache item is allowed, so lines are checked only once cached; a
            ' deleted or expired one is cleared and fails validation.
            If Not ChildCacheItem Is Nothing Then
                If Not DataLayer.PurchaseOrderLine_List.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= DateTime.Now Then
                    ChildCacheItem = Nothing
                    Return False
                End If
            End If
            Return True
        End Function


    End Module
End Namespace
