' Holds the key for one cached Job_ByPurchaseOrder lookup: a nullable purchase order ID, turned on
' demand into a SQL input parameter. It extends the framework CacheItem. Both parameter properties
' build new SqlParameter objects on every read.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Job_ByPurchaseOrder

#Region "Job_ByPurchaseOrder Cache Item"

    ''' <summary>
    ''' Cache object for Job_ByPurchaseOrder
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Nothing is handed unchanged to CreateParameter as the parameter value.
        ''' </summary>
        Public Property PurchaseOrderID As Integer?

        ''' <summary>
        ''' A new list and a new parameter are built on each read. A SqlParameter can belong to only
        ''' one command's parameter collection, so a shared instance could not be reused across
        ''' executions.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)

                paramList.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

                Return paramList
            End Get
        End Property

        ''' <summary>
        ''' AddRange reads SQLParameters again, so this list also holds freshly built parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)()

                paramList.AddRange(SQLParameters)

                Return paramList
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(PurchaseOrderID As Integer?)
            Me.PurchaseOrderID = PurchaseOrderID
        End Sub

    End Class

#End Region

End Namespace
