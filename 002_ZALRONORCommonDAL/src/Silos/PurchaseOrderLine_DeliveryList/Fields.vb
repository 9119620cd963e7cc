' Holds the DeliveryList result-table column names as string fields, each equal to its own name,
' so that filtering code reads DataRow columns by a shared name.
Namespace Silos.PurchaseOrderLine_DeliveryList
Public Module Fields

    Public DELIVERYQTY As String = "DELIVERYQTY"
    ''' <summary>
    ''' ApplyLinq reads this column as Integer? when filtering MasterData by DeliveryStatusID, so
    ''' the name must match a column the procedure returns.
    ''' </summary>
    Public DELIVERYSTATUSID As String = "DELIVERYSTATUSID"
    Public FAULTYQTY As String = "FAULTYQTY"
    Public ITEMQTY As String = "ITEMQTY"
    Public NONDELIVERYQTY As String = "NONDELIVERYQTY"
    Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public REJECTQTY As String = "REJECTQTY"
    Public RETURNQTY As String = "RETURNQTY"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
