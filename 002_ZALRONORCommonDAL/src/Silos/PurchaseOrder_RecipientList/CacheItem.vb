Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Attributes
Imports System.ComponentModel

Namespace Silos.PurchaseOrder_RecipientList
    ''' <summary>
    ''' One cached recipient list, keyed by purchase order ID. Nothing is a valid key and is passed
    ''' on to the procedure as it is.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Purpose: The Purchase Order ID to assign the recipients to
        ''' </summary>
        Public Property PurchaseOrderID As Integer?

        ''' <summary>
        ''' Builds new parameter objects on each read, so every command gets its own instances.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the same parameter as SQLParameters, also newly built on each
        ''' read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim val As New List(Of SqlParameter)
                val.AddRange(SQLParameters)
                Return val
            End Get
        End Property

        ''' <summary>
        ''' Purpose: Create a new Cache Item
        ''' </summary>
        Public Sub New()

            '-- For LINQ to SQL ---
        End Sub

        ''' <summary>
        ''' Purpose: Create a new Cache Item
        ''' </summary>
        ''' <param name="PurchaseOrderID">The Purchase Order ID to assign the recipients to</param>
        Public Sub New(ByVal PurchaseOrderID As Integer?)

            '-- For Stored Proc ----
            Me.PurchaseOrderID = PurchaseOrderID
        End Sub

    End Class
End Namespace
