' Cache item for production list types. It adds no query inputs, so SQLParameters and
' LinqParameters each return a new empty list on every read, and everything else comes from
' Framework.CacheItem.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.ProductionListType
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
                result.AddRange(Me.SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()

        End Sub

    End Class
End Namespace
