' Names the two columns of the cost type result.
Namespace Silos.CostType
Public Module Fields
    Public COSTTYPEID As String = "COSTTYPEID"
    Public COSTTYPENAME As String = "COSTTYPENAME"
End Module
End Namespace
