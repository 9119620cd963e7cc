' Declares the WebsiteAction CacheExpiry class, which has no members.
Namespace Silos.WebsiteAction
Public Class CacheExpiry

End Class
End Namespace
