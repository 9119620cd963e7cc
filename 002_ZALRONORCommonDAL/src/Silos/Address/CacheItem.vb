' Cache key for one Address lookup. It holds a nullable AddressID and turns it into the SQL
' parameter list used for the query.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Address
''' <summary>
''' Entity class representing the 'Address' table.
''' </summary>
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property AddressID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            ' A new list is built on every read, so callers may add to it without changing later
            ' results. A Nothing AddressID is passed through to ParameterHelper as it is.
            result.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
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

    Public Sub New(AddressID As Nullable(Of Integer))
        Me.AddressID = AddressID
    End Sub

End Class
End Namespace
