' Names the columns of the movement data table as shared strings, each holding its own name.
Namespace Silos.Movement
  ''' <summary>
  ''' ApplyLinq reads ISCURRENT and the nine ID and number filter columns through these names, so a
  ''' column renamed in the procedure's result must be renamed here as well.
  ''' </summary>
  Public Module Fields
    ''' <summary>
    ''' Read with Field(Of Boolean) in ApplyLinq, so this column must hold non-null Boolean values
    ''' when IsCurrent filtering is on.
    ''' </summary>
    Public ISCURRENT As String = "ISCURRENT"
    Public ITEMQTY As String = "ITEMQTY"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public MOVEMENTDATETIME As String = "MOVEMENTDATETIME"
    Public MOVEMENTID As String = "MOVEMENTID"
    Public MOVEMENTTYPEID As String = "MOVEMENTTYPEID"
    Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
    Public NOTES As String = "NOTES"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTIONLISTNO As String = "PRODUCTIONLISTNO"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKTAKEID As String = "STOCKTAKEID"
    Public STOCKTAKENO As String = "STOCKTAKENO"
    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"

  End Module
End Namespace
