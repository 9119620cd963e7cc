' Column names in the search results. ApplyLinq reads PURCHASEORDERID and SUPPLIERID as nullable
' integers to filter the cached table.
Namespace Silos.PurchaseOrderLine_Search

    Public Module Fields
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public ORDERLINESUMMARY As String = "ORDERLINESUMMARY"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public SUPPLIERID As String = "SUPPLIERID"
    End Module

End Namespace
