' Column-name strings for ItemType rows; CacheItem.ApplyLinq reads ISACTIVE to filter cached rows.
Namespace Silos.ItemType
    Public Module Fields
        Public ISACTIVE As String = "ISACTIVE"
        Public ITEMTYPEID As String = "ITEMTYPEID"
        Public ITEMTYPENAME As String = "ITEMTYPENAME"
        Public SORTORDER As String = "SORTORDER"
    End Module
End Namespace
