' Keeps the grid's cache handle. IsValid returns True only while the handle is in the
' ProductionList_List cache and not expired; otherwise it clears the handle.
Namespace ProductionList.List
  Module Grid_DATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      Else
        If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductionList_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
          CacheItem = Nothing
          Return False
        Else
          Return True
        End If
      End If
    End Function


  End Module
End Namespace
