Namespace Silos.PurchaseOrderLine_Delivery
''' <summary>
''' Column names in the procedure's result set. These are writable fields, not constants.
''' </summary>
Public Module Fields

    ''' <summary>
    ''' Each field starts with a value equal to its own name, so code that reads a result-set column
    ''' through these fields finds it only as long as nothing reassigns the field at run time.
    ''' </summary>
    Public DELIVERYDEFAULTSTOCKLOCATIONID As String = "DELIVERYDEFAULTSTOCKLOCATIONID"
    Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
    Public ITEMQTY As String = "ITEMQTY"
    Public NOTES As String = "NOTES"
    Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    ''' <summary>
    ''' If the procedure renames a column, the matching string here must change too, or lookups
    ''' through that field will no longer find the column.
    ''' </summary>
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"

End Module
End Namespace
