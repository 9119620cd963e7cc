Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Supplier
    ''' <summary>
    ''' One cached result of usp_GetSupplier, keyed by the SupplierID it was loaded with.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Built fresh on each read, since one SqlParameter cannot belong to two commands.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(SupplierID As Integer?)
            Me.SupplierID = SupplierID
        End Sub

    End Class
End Namespace
