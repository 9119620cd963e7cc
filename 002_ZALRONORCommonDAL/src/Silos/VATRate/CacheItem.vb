' Supplies the parameter lists for the VAT rate cache item. SQLParameters is always empty, and
' LinqParameters copies it, so both properties return a new empty list on each read.
Imports ZALRONOR.Common.DAL.Framework.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace Silos.VATRate
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim lstParams As New List(Of SqlParameter)

        Return lstParams

      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim lstParams As New List(Of SqlParameter)

        lstParams.AddRange(SQLParameters)

        Return lstParams
      End Get
    End Property

  End Class
End Namespace
