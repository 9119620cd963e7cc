' Holds the field names of the purchase order line grid list as public module strings, each set to
' its own upper-case name. Callers can refer to fields through these members instead of repeating
' literals. As Public module variables rather than Const values, they are shared and assignable by
' any code.
Namespace Silos.PurchaseOrderLine_GridList
  Public Module Fields
    Public BATCHPRICE As String = "BATCHPRICE"
    Public BATCHQTY As String = "BATCHQTY"
    Public BATCHSIZE As String = "BATCHSIZE"
    Public DELIVERYITEMPRICE As String = "DELIVERYITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICE As String = "LINEPRICE"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public SHORTPRODUCTNOTES As String = "SHORTPRODUCTNOTES"
    Public TOTALLINEPRICE As String = "TOTALLINEPRICE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  End Module
End Namespace
