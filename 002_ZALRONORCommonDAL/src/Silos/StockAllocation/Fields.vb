Namespace Silos.StockAllocation
  Public Module Fields

    ''' <summary>
    ''' Read as a nullable Integer when filtering; a name the returned table lacks makes the row
    ''' lookup fail.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public DELIVERYPRICE As String = "DELIVERYPRICE"
    Public DELIVERYSTATUSNAME As String = "DELIVERYSTATUSNAME"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public JOBID As String = "JOBID"
    Public JOBNO As String = "JOBNO"
    Public LINEPRICE As String = "LINEPRICE"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    ''' <summary>
    ''' Last of the five columns ApplyLinq filters on.
    ''' </summary>
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public STOCKALLOCATIONID As String = "STOCKALLOCATIONID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TOTALLINEPRICE As String = "TOTALLINEPRICE"

  End Module
End Namespace
