' Upper-case column names for stock-take type rows.
Namespace Silos.StocktakeType
Public Module Fields
#Region "Constants"

Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"
Public STOCKTAKETYPENAME As String = "STOCKTAKETYPENAME"

#End Region

End Module
End Namespace
