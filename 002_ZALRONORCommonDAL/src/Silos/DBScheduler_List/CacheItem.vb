' Cache entry for the scheduler list. The procedure takes no inputs, so SQLParameters returns a
' new empty list on each read and LinqParameters is also always empty.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBScheduler_List

Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get

            Return New List(Of SqlClient.SqlParameter)

        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get

            Dim parameters = New List(Of SqlClient.SqlParameter)

            parameters.AddRange(SQLParameters)

            Return parameters

        End Get
    End Property

End Class
End Namespace
