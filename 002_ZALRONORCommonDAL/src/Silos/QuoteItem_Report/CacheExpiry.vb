' Declares the report silo's CacheExpiry class, which has no members.
Namespace Silos.QuoteItem_Report

Public Class CacheExpiry

End Class

End Namespace
