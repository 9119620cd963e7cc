' Keeps the Location_List cache handle at module level and reports whether it can still be used.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Namespace Location.List
Module Grid_DATA


    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        Else
            ' If the data layer no longer holds the cache or its expiry is at or before now, the
            ' handle is dropped so later calls return False at once.
            If Not RENNONOR.DataLayer.Location_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End If
    End Function


End Module
End Namespace
