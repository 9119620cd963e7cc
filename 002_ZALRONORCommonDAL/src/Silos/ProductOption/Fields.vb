' Column names that ApplyLinq uses to read ISACTIVE, PRODUCTID and PRODUCTOPTIONID from cached
' rows.
Namespace Silos.ProductOption
Public Module Fields

    Public ISACTIVE As String = "ISACTIVE"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
    Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
    Public SUPPLIERPRODUCTID As String = "SUPPLIERPRODUCTID"
End Module
End Namespace
