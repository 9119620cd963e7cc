' Declares an empty class with no members or behavior.
Namespace Silos.ErrorLog_SQLTimeoutAlertText

Public Class CacheExpiry

End Class

End Namespace
