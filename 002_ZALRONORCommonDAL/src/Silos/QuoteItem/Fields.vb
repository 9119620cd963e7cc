' Names of the quote-item columns, each equal to its own text.
Namespace Silos.QuoteItem

Public Module Fields

    Public ITEMTYPEID As String = "ITEMTYPEID"
    Public NOTES As String = "NOTES"
    Public QUOTEID As String = "QUOTEID"
    Public QUOTEITEMID As String = "QUOTEITEMID"

End Module

End Namespace
