' Column names of the QuoteStatus result set, held as upper-case strings.
Option Explicit On
Option Strict On
Option Compare Binary
Namespace Silos.QuoteStatus
    Public Module Fields
        Public QUOTESTATUSID As String = "QUOTESTATUSID"
        Public QUOTESTATUSNAME As String = "QUOTESTATUSNAME"
    End Module
End Namespace
