' Empties the SupplierType cache and the Supplier, Supplier_List and Supplier_SimpleList caches,
' so the next read of each reloads from the database. Save and Delete call these methods after
' every attempt.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.SupplierType
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierType.CacheItemList.Clear
    End Sub

    ''' <summary>
    ''' Clears the same four caches as ExpireSaveRelatedCache.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierType.CacheItemList.Clear
    End Sub

End Class
End Namespace
