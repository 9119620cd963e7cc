' Column names for stock location rows; CacheItem's filter reads ISACTIVE and LOCATIONID through
' them.
Namespace Silos.StockLocation
Public Module Fields

    Public ISACTIVE As String = "ISACTIVE"
    Public LOCATIONID As String = "LOCATIONID"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"

End Module
End Namespace
