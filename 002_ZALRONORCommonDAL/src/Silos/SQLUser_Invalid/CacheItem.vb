' Extends the framework cache item for a query that takes no arguments. Every read of either
' property builds a fresh, empty SqlParameter list.
Imports System.Data.SqlClient

Namespace Silos.SQLUser_Invalid

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem


        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

    End Class

End Namespace
