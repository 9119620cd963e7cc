' Column names of the return-to-stock item result, each stored as a string equal to its own name,
' used to read fields from result rows.
Namespace Silos.ProductionListItem_ReturnToStock
    Public Module Fields
        Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
        Public AVAILABLEQTY As String = "AVAILABLEQTY"
        Public PRODUCTIONLISTID As String = "PRODUCTIONLISTID"
        Public PRODUCTIONLISTITEMID As String = "PRODUCTIONLISTITEMID"
        Public PRODUCTNAME As String = "PRODUCTNAME"
        Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
        ''' <summary>
        ''' The column that ApplyLinq compares against the requested product type.
        ''' </summary>
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    End Module
End Namespace
