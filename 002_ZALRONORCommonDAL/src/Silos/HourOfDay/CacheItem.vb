' Cached result of usp_System_GetHourOfDay, whose query takes no parameters, so SQLParameters and
' LinqParameters always return empty lists.
Namespace Silos.HourOfDay
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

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

    Public Sub New()
      ' Default constructor
    End Sub

  End Class
End Namespace
