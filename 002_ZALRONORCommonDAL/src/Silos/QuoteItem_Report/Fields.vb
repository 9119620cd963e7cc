' Names of the report's columns, each equal to its own text.
Namespace Silos.QuoteItem_Report

Public Module Fields

    Public ITEMTYPENAME As String = "ITEMTYPENAME"
    Public NOTES As String = "NOTES"
    Public QUOTEID As String = "QUOTEID"

End Module

End Namespace
