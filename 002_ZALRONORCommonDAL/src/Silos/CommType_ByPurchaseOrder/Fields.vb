' Column names for reading CommType_ByPurchaseOrder result rows, which are keyed by purchase
' order.
Namespace Silos.CommType_ByPurchaseOrder
Public Module Fields

    Public COMMTYPEID As String = "COMMTYPEID"
    Public COMMTYPENAME As String = "COMMTYPENAME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"

End Module
End Namespace
