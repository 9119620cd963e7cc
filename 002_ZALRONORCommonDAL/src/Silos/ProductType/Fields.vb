' Holds the upper-case column names that ProductType filtering reads from MasterData rows.
Namespace Silos.ProductType
Public Module Fields
    Public HASPRODUCTOPTION As String = "HASPRODUCTOPTION"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTPRODUCTSELECTION As String = "ISNOTPRODUCTSELECTION"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
End Module
End Namespace
