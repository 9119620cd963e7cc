' Holds the field-name strings for the StockAllocation_Available_List silo; each value is spelled
' exactly like its field name, so callers can refer to result fields without repeating literals.
Namespace Silos.StockAllocation_Available_List
 Public Module Fields

#Region " Constants "

  ''' <summary>
  ''' These are Public module fields, not Const declarations, so their values can be reassigned at
  ''' run time.
  ''' </summary>
  Public ALLOCATEDQTY As String = "ALLOCATEDQTY"
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public JOBID As String = "JOBID"
  Public JOBNO As String = "JOBNO"
  Public PRODUCTCODE As String = "PRODUCTCODE"
  Public PRODUCTID As String = "PRODUCTID"
  Public PRODUCTNAME As String = "PRODUCTNAME"
  Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
  Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
  Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
  Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
  Public ROWID As String = "ROWID"
  Public STARTDATE As String = "STARTDATE"

#End Region

 End Module
End Namespace
