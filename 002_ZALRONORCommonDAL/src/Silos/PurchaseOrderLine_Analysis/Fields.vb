Namespace Silos.PurchaseOrderLine_Analysis
''' <summary>
''' Column names for the analysis results. Each value equals its field name, so a renamed column
''' must change both the name and the string.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' These are Public module variables rather than Const, so each value is read at run time and
    ''' any code can reassign it; none can be used where a constant is required, such as an
    ''' attribute argument.
    ''' </summary>
    Public BATCHPRICE As String = "BATCHPRICE"
    Public BATCHQTY As String = "BATCHQTY"
    Public BATCHSIZE As String = "BATCHSIZE"
    Public DELIVERYITEMPRICE As String = "DELIVERYITEMPRICE"
    Public ISCONSUMABLE As String = "ISCONSUMABLE"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICE As String = "LINEPRICE"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public ORDERSTATUSID As String = "ORDERSTATUSID"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    ''' <summary>
    ''' Members are kept in alphabetical order, so a new column goes in its sorted place, as
    ''' PURCHASEORDERLINEID sits between PURCHASEORDERID and PURCHASEORDERNO.
    ''' </summary>
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    Public SCHEDULEDDELIVERYDATETIME As String = "SCHEDULEDDELIVERYDATETIME"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TOTALLINEPRICE As String = "TOTALLINEPRICE"
    ''' <summary>
    ''' Declaration order has no effect at run time; it only keeps the list easy to scan.
    ''' </summary>
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
