' Describes one cached lookup keyed by a nullable purchase order line ID. It extends the framework
' cache item and turns that ID into the single SQL parameter the query needs.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrderLine
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property PurchaseOrderLineID As Integer?

    ''' <summary>
    ''' Builds a new one-item list on each read, so every caller gets its own list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim returnData As New List(Of SqlParameter)

            returnData.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))

            Return returnData
        End Get
    End Property

    ''' <summary>
    ''' Returns the same parameters as SQLParameters, copied into a separate new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim returnData As New List(Of SqlParameter)

            returnData.AddRange(SQLParameters)

            Return returnData
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(PurchaseOrderLineID As Integer?)

        Me.PurchaseOrderLineID = PurchaseOrderLineID

    End Sub

End Class
End Namespace
