' Names the VAT type table columns; ApplyLinq reads ISACTIVE by this name.
Namespace Silos.VATType
    Public Module Fields
        Public ISACTIVE As String = "ISACTIVE"
        Public SORTORDER As String = "SORTORDER"
        Public VATTYPEID As String = "VATTYPEID"
        Public VATTYPENAME As String = "VATTYPENAME"
    End Module
End Namespace
