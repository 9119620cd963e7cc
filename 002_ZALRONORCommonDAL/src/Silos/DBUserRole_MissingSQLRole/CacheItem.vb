' Extends the framework cache item with parameter lists for the missing-SQL-role query:
' SQLParameters builds an empty list, and LinqParameters copies it into a new list.
Namespace Silos.DBUserRole_MissingSQLRole
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem


    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' A new list is built on each read, so a caller that changes the returned list does
            ' not change later reads.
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
