' Upper-case column names for product rows. Each field holds its own name as text, for code that
' looks up columns by name.
Namespace Silos.Product
Public Module Fields

    ''' <summary>
    ''' These are Public fields, not constants, so any code can reassign one at run time, and every
    ''' later lookup through that field then uses the new text.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public DEFAULTSTOCKLOCATIONID As String = "DEFAULTSTOCKLOCATIONID"
    Public ENDCLIENTID As String = "ENDCLIENTID"
    Public HASPRODUCTOPTION As String = "HASPRODUCTOPTION"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISCONSUMABLE As String = "ISCONSUMABLE"
    Public NOTES As String = "NOTES"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTNO As String = "PRODUCTNO"
    Public PRODUCTOPTIONCOUNT As String = "PRODUCTOPTIONCOUNT"
    Public PRODUCTSELECTIONITEMCOUNT As String = "PRODUCTSELECTIONITEMCOUNT"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public TARGETQTY As String = "TARGETQTY"
End Module
End Namespace
