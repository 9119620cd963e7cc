' Names the columns of the current-stock result table as public string fields, each holding its
' own name in capitals. ApplyLinq reads the four ID columns by these names, so each value must
' match the column name the stored procedure returns.
Namespace Silos.Movement_CurrentStock

  Public Module Fields

    Public CURRENTSTOCKID As String = "CURRENTSTOCKID"
    Public ISCONSUMABLE As String = "ISCONSUMABLE"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public NOTES As String = "NOTES"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKQTY As String = "STOCKQTY"

  End Module

End Namespace
