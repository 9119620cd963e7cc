' Holds the field-name strings for purchase order data, and each value is exactly the text of its
' own identifier. They are module fields, not constants, so they are read at run time and can be
' reassigned by any code that can see them. Module members are promoted to the namespace, so code
' inside Silos.PurchaseOrder can use them without the Fields prefix.
Namespace Silos.PurchaseOrder

    ''' <summary>
    ''' Keep each value identical to its identifier so that code using the name and code using the
    ''' literal text stay interchangeable.
    ''' </summary>
    Public Module Fields
        Public CREDITEXCVAT As String = "CREDITEXCVAT"
        Public DELIVERYEXCVAT As String = "DELIVERYEXCVAT"
        Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
        Public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
        Public GOODSEXCVAT As String = "GOODSEXCVAT"
        Public HASLINEITEMS As String = "HASLINEITEMS"
        Public ISCANCELLED As String = "ISCANCELLED"
        Public ISCONFIRMED As String = "ISCONFIRMED"
        Public ISDRAFT As String = "ISDRAFT"
        ''' <summary>
        ''' ISPENDING and ISNOTPENDING are separate names, so code testing one state must name the
        ''' field it needs rather than negating the other.
        ''' </summary>
        Public ISNOTPENDING As String = "ISNOTPENDING"
        Public ISPENDING As String = "ISPENDING"
        Public LASTDELIVERYDATETIME As String = "LASTDELIVERYDATETIME"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public ORDERSTATUSID As String = "ORDERSTATUSID"
        Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
        Public PRIVATENOTES As String = "PRIVATENOTES"
        Public PUBLICNOTES As String = "PUBLICNOTES"
        Public PURCHASEBYUID As String = "PURCHASEBYUID"
        Public PURCHASEORDERCREDITLINECOUNT As String = "PURCHASEORDERCREDITLINECOUNT"
        Public PURCHASEORDERDELIVERYADDRESSTEXT As String = "PURCHASEORDERDELIVERYADDRESSTEXT"
        ''' <summary>
        ''' PURCHASEORDERID and PURCHASEORDERNO also exist in the PurchaseOrder_ByJob Fields module,
        ''' so importing both namespaces makes unqualified use ambiguous.
        ''' </summary>
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERLINECOUNT As String = "PURCHASEORDERLINECOUNT"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
        Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
        Public PURCHASEORDERTOADDRESSTEXT As String = "PURCHASEORDERTOADDRESSTEXT"
        Public SCHEDULEDDELIVERYDATETIME As String = "SCHEDULEDDELIVERYDATETIME"
        Public SENTDATETIME As String = "SENTDATETIME"
        Public STOCKALLOCATIONCOUNT As String = "STOCKALLOCATIONCOUNT"
        Public SUBTITLETEXT As String = "SUBTITLETEXT"
        Public SUPPLIERCONTACTEMAIL As String = "SUPPLIERCONTACTEMAIL"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public TOTALCREDITITEMQTY As String = "TOTALCREDITITEMQTY"
        Public TOTALDELIVERYITEMQTY As String = "TOTALDELIVERYITEMQTY"
        Public TOTALEXCVAT As String = "TOTALEXCVAT"
        Public TOTALITEMQTY As String = "TOTALITEMQTY"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        ''' <summary>
        ''' The list is otherwise alphabetical, and this entry sits after TRAFFICLIGHTID, so look
        ''' members up by name rather than by position.
        ''' </summary>
        Public PURCHASEBYUSERDISPLAYNAME As String = "PURCHASEBYUSERDISPLAYNAME"

    End Module

End Namespace
