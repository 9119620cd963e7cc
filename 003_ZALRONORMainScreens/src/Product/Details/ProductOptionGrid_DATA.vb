' Keeps one shared cache handle for the product option grid, and IsValid reports whether that
' handle can still be reused.
Option Explicit On
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Framework


Namespace Product.Details

  Friend Module ProductOptionGrid_DATA


    Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False

      If RENNONOR.DataLayer.ProductOption.CacheExists(CacheItem.CacheItemID) = False Or _
        CacheItem.ExpiryDateTime <= DateTime.Now Then
        ' Dropping a stale handle makes later calls stop at the Nothing check until a new handle
        ' is assigned.
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
