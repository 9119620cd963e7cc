' Holds, as string fields, the column names of the rows loaded from usp_GetJobProduct_Total, which
' code uses to read DataRow values by name.
Namespace Silos.JobProduct_Total
Public Module Fields
    Public ALLOCATEDCOST As String = "ALLOCATEDCOST"
    Public AVAILABLEQTY As String = "AVAILABLEQTY"
    Public BOMQTY As String = "BOMQTY"
    Public CLIENTID As String = "CLIENTID"
    Public ISCONSUMABLE As String = "ISCONSUMABLE"
    ''' <summary>
    ''' ISCURRENT, ISINSTOCK, ISNOTCONSUMABLE, ISONORDER, ISPURCHASEREQ and PRODUCTTYPEID are read
    ''' by ApplyLinq. A value here that names no returned column makes row.Field throw during
    ''' filtering.
    ''' </summary>
    Public ISCURRENT As String = "ISCURRENT"
    Public ISINSTOCK As String = "ISINSTOCK"
    ''' <summary>
    ''' This is separate from ISCONSUMABLE above; the IsNotConsumable filter reads this column.
    ''' </summary>
    Public ISNOTCONSUMABLE As String = "ISNOTCONSUMABLE"
    Public ISONORDER As String = "ISONORDER"
    Public ISPURCHASEREQ As String = "ISPURCHASEREQ"
    Public JOBID As String = "JOBID"
    Public PENDINGQTY As String = "PENDINGQTY"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public PURCHASEQTY As String = "PURCHASEQTY"
    Public QTYTAKENBLANKTEXT As String = "QTYTAKENBLANKTEXT"
    Public REQUIREDCOST As String = "REQUIREDCOST"
    Public REQUIREDQTY As String = "REQUIREDQTY"
    Public ROWNO As String = "ROWNO"
    Public TAKENBYBLANKTEXT As String = "TAKENBYBLANKTEXT"
    Public TOTALCOST As String = "TOTALCOST"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public USEDQTY As String = "USEDQTY"
End Module
End Namespace
