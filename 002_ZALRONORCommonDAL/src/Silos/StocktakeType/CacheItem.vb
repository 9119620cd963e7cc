' Cache entry for the stock-take type list, which takes no filter, so every request has the same
' empty parameter set.
Namespace Silos.StocktakeType
Public Class CacheItem
  Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Parameters"

  ''' <summary>
  ''' Returns a new, empty list on each read.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim output As New List(Of SqlClient.SqlParameter)

      ' No parameters defined. 
      Return output
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim output As New List(Of SqlClient.SqlParameter)
      output.AddRange(SQLParameters)
      Return output
    End Get
  End Property

#End Region

End Class

End Namespace
