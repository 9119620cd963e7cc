' Key for a cached product lookup: it holds one nullable ProductID and turns it into a single
' input SQL parameter on demand.
Imports System.Data.SqlClient

Namespace Silos.Product
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property ProductID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, so each caller gets its own list. A null ProductID is
    ''' passed as it is to CreateParameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, System.Data.ParameterDirection.Input, ProductID))
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returns the same parameters as SQLParameters, copied into a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Leaves ProductID as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Called when actually setting up a cache item for the very first time.
    ''' </summary>
    Public Sub New(ByVal ProductID As Integer?)
        Me.ProductID = ProductID
    End Sub

End Class
End Namespace
