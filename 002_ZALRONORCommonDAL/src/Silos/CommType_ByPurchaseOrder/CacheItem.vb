' Carries the nullable PurchaseOrderID that keys the CommType_ByPurchaseOrder cache and turns it
' into the single Int input parameter for the stored procedure. LinqParameters returns a new list
' holding the same parameters.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.CommType_ByPurchaseOrder
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
    Public Property PurchaseOrderID As Integer?
#End Region

#Region "Parameters"
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            ' A Nothing PurchaseOrderID is passed to ParameterHelper as it is; the shown code does
            ' not replace it.
            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get

    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(
                   ByVal PurchaseOrderID As Integer?
                   )

        MyBase.New()
        Me.PurchaseOrderID = PurchaseOrderID
    End Sub
#End Region

End Class
End Namespace
