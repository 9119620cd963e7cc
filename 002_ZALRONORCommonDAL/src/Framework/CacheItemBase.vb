Imports System.Data.SqlClient

Namespace Framework
  ''' <summary>
  ''' A cache item whose silo must say which parameters its procedure is called with.
  ''' </summary>
  Public MustInherit Class CacheItemBase
    Inherits CacheItem

    Public MustOverride ReadOnly Property SQLParameters As List(Of SqlParameter)

  End Class
End Namespace
