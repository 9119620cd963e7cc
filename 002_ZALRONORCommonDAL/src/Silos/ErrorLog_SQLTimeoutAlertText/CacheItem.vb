' Extends the framework cache item with this query's parameter lists. SQLParameters returns a new
' empty list on each read, and LinqParameters returns a new list copied from it, so both are
' empty.
Namespace Silos.ErrorLog_SQLTimeoutAlertText

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

End Class

End Namespace
