' Specialises the framework CacheItem for job status queries, which take no arguments:
' SQLParameters yields a new empty list on every read, and LinqParameters copies that into another
' new list.
Namespace Silos.JobStatus
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Sub New()

        End Sub

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

    End Class
End Namespace
