' Extends the framework cache item for ActionPriority. The procedure takes no arguments, so
' SQLParameters returns a new empty list on each read and LinqParameters copies that list.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.ActionPriority
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)

        Return params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.AddRange(SQLParameters)

        Return params
      End Get
    End Property

  End Class
End Namespace
