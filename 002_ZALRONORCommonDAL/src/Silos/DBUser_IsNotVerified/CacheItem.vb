' Cache item for this namespace that adds two parameter lists to the base CacheItem; both lists
' come back empty, so the stored procedure is called with no parameters.
Namespace Silos.DBUser_IsNotVerified
Public Class CacheItem

    Inherits Framework.CacheItem

#Region " SQL and LINQ Parameters "

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim Result As New List(Of SqlClient.SqlParameter)
            Return Result
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim Result As New List(Of SqlClient.SqlParameter)
            Result.AddRange(SQLParameters)
            Return Result
        End Get
    End Property

#End Region

End Class
End Namespace
