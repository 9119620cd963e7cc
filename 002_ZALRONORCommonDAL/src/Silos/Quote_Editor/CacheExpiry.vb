' Declares CacheExpiry as a class with no members.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.Quote_Editor
Public Class CacheExpiry

End Class
End Namespace
