' Declares an empty class with no members, state or behaviour.
Namespace Silos.StocktakeItem_Totals
Public Class CacheExpiry
End Class
End Namespace
