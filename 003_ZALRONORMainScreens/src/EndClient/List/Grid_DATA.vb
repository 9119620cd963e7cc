' Holds one shared cache entry. IsValid reports whether the entry is usable and clears it once the
' cache is missing or expired.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace EndClient.List
Module Grid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.EndClient.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function
End Module
End Namespace
