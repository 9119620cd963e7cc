' Action-filter cache entry whose query takes no parameters: SQLParameters builds a new empty list
' on each read.
Namespace Silos.ActionFilter
Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim paramList As New List(Of SqlClient.SqlParameter)

            Return paramList
        End Get
    End Property

    ''' <summary>
    ''' Starts from a fresh copy of SQLParameters, so it is likewise empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim paramList As New List(Of SqlClient.SqlParameter)
            paramList.AddRange(SQLParameters)

            Return paramList
        End Get
    End Property

End Class

Public Class CacheExpiry

End Class
End Namespace
