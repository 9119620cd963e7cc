' Holds the nine optional filters of a purchase order line analysis request and turns them into
' stored-procedure input parameters. The filters are set either through the nine-argument
' constructor or through the properties afterwards. SQLParameters builds a new list from the
' current values each time it is read, so a property changed later shows up on the next read.
' LinqParameters copies that list into another new list, so callers can change the list they get
' without affecting any other caller.
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrderLine_Analysis
''' <summary>
''' Derives from the framework CacheItem, which supplies the CacheItemID that silo lookups such as
''' CacheExists compare against.
''' </summary>
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Every filter is nullable, and Nothing is handed to ParameterHelper as it stands rather than
    ''' being swapped for a default here.
    ''' </summary>
    Public Property DeliveryFromDate As Date?
    Public Property DeliveryToDate As Date?
    Public Property OrderFromDate As Date?
    Public Property OrderToDate As Date?
    Public Property OrderStatusID As Integer?
    Public Property ProductID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property PurchaseOrderNo As Integer?
    Public Property SupplierID As Integer?

    ''' <summary>
    ''' The parameterless form leaves all nine filters as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(DeliveryFromDate As Date?, DeliveryToDate As Date?, OrderFromDate As Date?, OrderToDate As Date?, OrderStatusID As Integer?, ProductID As Integer?, ProductTypeID As Integer?, PurchaseOrderNo As Integer?, SupplierID As Integer?)
        Me.DeliveryFromDate = DeliveryFromDate
        Me.DeliveryToDate = DeliveryToDate
        Me.OrderFromDate = OrderFromDate
        Me.OrderToDate = OrderToDate
        Me.OrderStatusID = OrderStatusID
        Me.ProductID = ProductID
        Me.ProductTypeID = ProductTypeID
        Me.PurchaseOrderNo = PurchaseOrderNo
        Me.SupplierID = SupplierID
    End Sub

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            ' Each parameter is named after its property and added in a fixed order, the four
            ' dates first and then the five integers.
            Dim result As New List(Of SqlParameter)
            result.Add(ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate))
            result.Add(ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate))
            result.Add(ParameterHelper.CreateParameter("OrderFromDate", SqlDbType.Date, ParameterDirection.Input, OrderFromDate))
            result.Add(ParameterHelper.CreateParameter("OrderToDate", SqlDbType.Date, ParameterDirection.Input, OrderToDate))
            result.Add(ParameterHelper.CreateParameter("OrderStatusID", SqlDbType.Int, ParameterDirection.Input, OrderStatusID))
            result.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            result.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
            result.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
            result.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

            Return result
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim Result As New List(Of SqlParameter)
            Result.AddRange(SQLParameters)
            Return Result
        End Get
    End Property

End Class
End Namespace
