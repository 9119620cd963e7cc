' Cache item for dimension type queries, adding the parameter lists used when the item is queried
' and filtered.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace Silos.DimensionType
Public Class CacheItem
  Inherits ZALRONOR.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Builds a new empty list on each read, so the query is sent with no parameters.
  ''' </summary>
  Public ReadOnly Property SQLParameters() As System.Collections.Generic.List(Of SqlClient.SqlParameter)
    Get
      Dim res As New List(Of SqlClient.SqlParameter)

      Return res
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As System.Collections.Generic.List(Of SqlClient.SqlParameter)
    Get
      Dim res As New List(Of SqlClient.SqlParameter)
      ' Copies SQLParameters, so this list is empty as well.
      res.addRange(sqlParameters())

      Return res
    End Get
  End Property

End Class
End Namespace
