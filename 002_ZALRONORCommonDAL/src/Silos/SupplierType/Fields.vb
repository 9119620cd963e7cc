' Column names for DataRow access; ApplyLinq reads ISACTIVE to filter rows.
Namespace Silos.SupplierType
Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public SUPPLIERTYPEID As String = "SUPPLIERTYPEID"
    Public SUPPLIERTYPENAME As String = "SUPPLIERTYPENAME"
End Module
End Namespace
