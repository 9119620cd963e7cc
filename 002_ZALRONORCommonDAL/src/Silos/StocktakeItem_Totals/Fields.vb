' Names the columns of the stocktake totals result set as public String fields whose values equal
' their names. CacheItem.ApplyLinq reads ISNOTASPLANNED, ISNOTEMPTYLOCATION, PRODUCTID and
' PRODUCTTYPEID through these members when filtering cached rows.
Namespace Silos.StocktakeItem_Totals
Public Module Fields
    Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
    Public COSTPRICEDIFFERENCE As String = "COSTPRICEDIFFERENCE"
    Public EXPECTEDITEMQTY As String = "EXPECTEDITEMQTY"
    Public ISNOTASPLANNED As String = "ISNOTASPLANNED"
    Public ISNOTEMPTYLOCATION As String = "ISNOTEMPTYLOCATION"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public ITEMQTYDIFFERENCE As String = "ITEMQTYDIFFERENCE"
    Public LINECOSTPRICE As String = "LINECOSTPRICE"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public STOCKTAKEID As String = "STOCKTAKEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
