' Declares an empty CacheExpiry class for Product_List, with no members.
Namespace Silos.Product_List

Public Class CacheExpiry


End Class
End Namespace
