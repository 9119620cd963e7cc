' Holds the upper-case VAT rate column names as public module-level strings.
Namespace Silos.VATRate
  Public Module Fields
    Public DATEFROM As String = "DATEFROM"
    Public DATETO As String = "DATETO"
    Public VATRATE As String = "VATRATE"
    Public VATRATEID As String = "VATRATEID"
    Public VATTYPEID As String = "VATTYPEID"
  End Module
End Namespace
