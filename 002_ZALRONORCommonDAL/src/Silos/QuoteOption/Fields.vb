' Upper-case column names of the QuoteOption result set, kept as string values so callers can read
' MasterData columns without repeating literals.
Option Explicit On
Option Strict On
Option Compare Binary
Namespace Silos.QuoteOption
    Public Module Fields
        Public ISCONFIRMED As String = "ISCONFIRMED"
        Public NOTES As String = "NOTES"
        Public OPTIONNO As String = "OPTIONNO"
        Public PRICEEXCVAT As String = "PRICEEXCVAT"
        Public QUOTEID As String = "QUOTEID"
        Public QUOTEOPTIONID As String = "QUOTEOPTIONID"
    End Module
End Namespace
