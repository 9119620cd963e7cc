' Names the columns of the stocktake item result set as public String fields, each holding exactly
' its own name. Code can then read a DataRow column through a member of this module instead of a
' repeated literal, so a column rename needs changing in one place only.
Namespace Silos.StocktakeItem
Public Module Fields
    Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
    Public COUNTBYUID As String = "COUNTBYUID"
    Public COUNTDATETIME As String = "COUNTDATETIME"
    Public EXPECTEDITEMQTY As String = "EXPECTEDITEMQTY"
    Public ISNOTASPLANNED As String = "ISNOTASPLANNED"
    Public ISNOTEMPTYLOCATION As String = "ISNOTEMPTYLOCATION"
    Public ITEMQTYDIFFERENCE As String = "ITEMQTYDIFFERENCE"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKTAKEID As String = "STOCKTAKEID"
    Public STOCKTAKEITEMID As String = "STOCKTAKEITEMID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public COUNTBYUSERDISPLAYNAME As String = "COUNTBYUSERDISPLAYNAME"
End Module
End Namespace
