' Extends the framework cache entry with this procedure's parameter lists. Both are rebuilt empty
' on every read.
Imports System.Data.SqlClient

Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.SQLUser_Inactive
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            '' None.

            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' Copies SQLParameters into a separate list, so callers never share parameter objects.
            parameters.AddRange(SQLParameters())
            Return parameters
        End Get
    End Property

End Class
End Namespace
