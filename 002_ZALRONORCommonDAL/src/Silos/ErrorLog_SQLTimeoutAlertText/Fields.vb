' Holds six public, writable string fields, each set to text identical to its own name. They are
' not constants, so code elsewhere can reassign them.
Namespace Silos.ErrorLog_SQLTimeoutAlertText

Module Fields
    Public ALERTEMAILADDRESS As String = "ALERTEMAILADDRESS"
    Public FROMDATETIME As String = "FROMDATETIME"
    Public ISALERT As String = "ISALERT"
    Public ISAUTOSQLTIMEOUTAZURELEVEL As String = "ISAUTOSQLTIMEOUTAZURELEVEL"
    Public TIMEOUTALERTTEXT As String = "TIMEOUTALERTTEXT"
    Public TODATETIME As String = "TODATETIME"
End Module

End Namespace
