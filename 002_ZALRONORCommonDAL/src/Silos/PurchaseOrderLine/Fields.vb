' Declares public string values, each equal to its own upper-case name, for purchase order line
' items such as batch and item quantities, prices, status flags, notes and related product,
' supplier and order IDs.
Namespace Silos.PurchaseOrderLine
Public Module Fields
    ''' <summary>
    ''' These are public module variables rather than Const, so they are read at run time and can be
    ''' reassigned by any code that can see the module.
    ''' </summary>
    Public BATCHPRICE As String = "BATCHPRICE"
    Public BATCHQTY As String = "BATCHQTY"
    Public BATCHSIZE As String = "BATCHSIZE"
    Public ISCANCELLED As String = "ISCANCELLED"
    Public ISCONFIRMED As String = "ISCONFIRMED"
    Public ISPENDING As String = "ISPENDING"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICE As String = "LINEPRICE"
    Public NOTES As String = "NOTES"
    Public ORDERLINESUMMARY As String = "ORDERLINESUMMARY"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public SUBTITLETEXT As String = "SUBTITLETEXT"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERPRODUCTID As String = "SUPPLIERPRODUCTID"
End Module
End Namespace
