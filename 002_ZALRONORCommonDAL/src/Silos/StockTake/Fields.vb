' Upper-case column names of the stock-take views and procedures, kept as module-level strings so
' that every row lookup uses one spelling instead of repeated literals.
Namespace Silos.StockTake
Public Module Fields
#Region "Constants"

  ' Views & Procs (db)
  Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
  Public LOCATIONID As String = "LOCATIONID"
  Public STOCKTAKEID As String = "STOCKTAKEID"
  Public STOCKTAKEITEMCOUNT As String = "STOCKTAKEITEMCOUNT"
  Public STOCKTAKEITEMTOTALCOUNT As String = "STOCKTAKEITEMTOTALCOUNT"
  Public STOCKTAKENO As String = "STOCKTAKENO"
  Public STOCKTAKESUBTITLE As String = "STOCKTAKESUBTITLE"
  Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"

#End Region

  End Module
End Namespace
