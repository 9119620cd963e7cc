' Cache entry for movement-type results. Its parameter lists carry nothing, so the stored
' procedure is called without inputs.
Namespace Silos.MovementType
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Properties "

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter)
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            ' This is a new list copied from SQLParameters, so it is empty as well.
            Dim p = New List(Of SqlClient.SqlParameter)
            p.AddRange(SQLParameters)

            Return p
        End Get
    End Property

#End Region

    Public Sub New()

    End Sub
End Class
End Namespace
