' Extends the framework cache item with parameter lists for the WebsiteAction query. Both lists
' are rebuilt on every read and hold no parameters, so usp_GetWebsiteAction is called without
' arguments.
Namespace Silos.WebsiteAction
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)

            Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

End Class
End Namespace
