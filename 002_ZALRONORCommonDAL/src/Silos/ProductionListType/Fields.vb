' Column names of the production list type result, each string equal to its own name.
Namespace Silos.ProductionListType
    Public Module Fields
        Public PRODUCTIONLISTTYPEID As String = "PRODUCTIONLISTTYPEID"
        Public PRODUCTIONLISTTYPENAME As String = "PRODUCTIONLISTTYPENAME"

    End Module
End Namespace
