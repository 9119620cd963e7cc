' Holds the column names used to read movement-type result rows.
Namespace Silos.MovementType
Public Module Fields
    Public MOVEMENTTYPEID As String = "MOVEMENTTYPEID"
    Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
End Module
End Namespace
