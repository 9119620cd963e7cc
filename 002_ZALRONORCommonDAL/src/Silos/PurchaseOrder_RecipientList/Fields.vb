' Five public string fields, each set to text identical to its own name, such as PURCHASEORDERID
' holding "PURCHASEORDERID".
Namespace Silos.PurchaseOrder_RecipientList
Public Module Fields

    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISCC As String = "ISCC"
    Public ISREPLYTO As String = "ISREPLYTO"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public USERDISPLAYNAME As String = "USERDISPLAYNAME"

End Module
End Namespace
