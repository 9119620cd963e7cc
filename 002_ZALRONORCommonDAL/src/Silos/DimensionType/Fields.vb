' Holds this silo's field name strings, each equal to its identifier.
Namespace Silos.DimensionType

    Public Module Fields
        Public DIMENSIONTYPEID As String = "DIMENSIONTYPEID"
        Public DIMENSIONTYPENAME As String = "DIMENSIONTYPENAME"
    End Module

End Namespace
