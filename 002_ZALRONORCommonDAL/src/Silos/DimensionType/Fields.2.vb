' Column and parameter names for dimension type data, held as public string fields.
Namespace Silos.DimensionType
Public Module Fields
  Public DIMENSIONTYPEID As String = "DIMENSIONTYPEID"
  Public DIMENSIONTYPENAME As String = "DIMENSIONTYPENAME"
End Module
End Namespace
