' Extends the framework cache item with parameter lists for the local date-time query. Both
' properties build a new empty list on every read, because the procedure takes no parameters.
Imports System.Data.SqlClient

Namespace Silos.LocalDateTime
Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            Return result
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
End Class
End Namespace
