' Holds Quote_Editor field names as public strings, each spelled the same as its own name.
Namespace Silos.Quote_Editor
Public Module Fields

Public CLIENTCONTACTID as String = "CLIENTCONTACTID"

Public CLIENTID as String = "CLIENTID"

Public QUOTEBYUID as String = "QUOTEBYUID"

Public QUOTEDATE as String = "QUOTEDATE"

Public QUOTEFULLNAME as String = "QUOTEFULLNAME"

Public QUOTEID as String = "QUOTEID"

End Module
End Namespace
