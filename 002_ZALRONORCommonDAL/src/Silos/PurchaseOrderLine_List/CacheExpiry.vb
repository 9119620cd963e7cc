' Declares an empty CacheExpiry class with no members in this namespace.
Imports System.Xml.Serialization

Namespace Silos.PurchaseOrderLine_List
  Public Class CacheExpiry


  End Class

End Namespace
