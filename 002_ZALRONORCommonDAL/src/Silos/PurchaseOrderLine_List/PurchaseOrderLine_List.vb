' Caches one purchase-order-line list query and narrows its rows in memory. CacheItem holds six
' filter values, and SQLParameters turns them into stored-procedure inputs. ApplyLinq builds a
' sibling item that reuses this item's MasterData and cache settings, swaps in new check-in, order
' and supplier filters, then keeps only the matching rows. The two delivery dates are copied
' across but never used to filter rows, so they only shape the database call. Fields holds the
' column names the row filter reads.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrderLine_List

    ''' <summary>
    ''' Inherits MasterData and the cache bookkeeping from the framework CacheItem; every branch of
    ''' ApplyLinq reads MasterData, so it must hold the fetched table before ApplyLinq is called.
    ''' </summary>
    Public Class CacheItem : Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property DeliveryFromDate As Date?
        Public Property DeliveryToDate As Date?
        Public Property IsDeliveryCheckIn As Boolean
        Public Property PurchaseOrderID As Integer?
        Public Property PurchaseOrderNo As Integer?
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Builds a new list on each read, always with the same six inputs in a fixed order;
        ''' nullable values go to ParameterHelper as they stand and none is skipped.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters = New List(Of SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, Me.DeliveryFromDate))
                parameters.Add(ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, Me.DeliveryToDate))
                parameters.Add(ParameterHelper.CreateParameter("IsDeliveryCheckIn", SqlDbType.Bit, ParameterDirection.Input, Me.IsDeliveryCheckIn))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderNo))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list filled from a fresh SQLParameters read, so changing it does not
        ''' affect later reads.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(
                ByVal DeliveryFromDate As Date?,
                ByVal DeliveryToDate As Date?,
                ByVal IsDeliveryCheckIn As Boolean,
                ByVal PurchaseOrderID As Integer?,
                ByVal PurchaseOrderNo As Integer?,
                ByVal SupplierID As Integer?)
            Me.DeliveryFromDate = DeliveryFromDate
            Me.DeliveryToDate = DeliveryToDate
            Me.IsDeliveryCheckIn = IsDeliveryCheckIn
            Me.PurchaseOrderID = PurchaseOrderID
            Me.PurchaseOrderNo = PurchaseOrderNo
            Me.SupplierID = SupplierID
        End Sub

        ''' <summary>
        ''' Leaves this item unchanged and returns a new one: the four arguments replace the
        ''' check-in, order and supplier filters, while the dates, ID, expiry and procedure names
        ''' come from this item, so the result expires with its source.
        ''' </summary>
        Public Function ApplyLinq(
                ByVal IsDeliveryCheckIn As Boolean,
                ByVal PurchaseOrderID As Integer?,
                ByVal PurchaseOrderNo As Integer?,
                ByVal SupplierID As Integer?) As CacheItem
            Dim newItem As New CacheItem(Me.DeliveryFromDate, Me.DeliveryToDate, Me.IsDeliveryCheckIn, Me.PurchaseOrderID, Me.PurchaseOrderNo, Me.SupplierID)
            newItem.IsDeliveryCheckIn = IsDeliveryCheckIn
            newItem.PurchaseOrderID = PurchaseOrderID
            newItem.PurchaseOrderNo = PurchaseOrderNo
            newItem.SupplierID = SupplierID
            newItem.CacheItemID = CacheItemID
            newItem.CacheExpiryMins = CacheExpiryMins
            newItem.ExpiryDateTime = ExpiryDateTime
            newItem.ProcName = ProcName
            newItem.RootName = RootName

            ' Filter rules: IsDeliveryCheckIn True keeps only rows whose ISDELIVERYCHECKIN is
            ' True, while False keeps rows whatever the flag; a Nothing ID or number puts no limit
            ' on that column. For example, IsDeliveryCheckIn False and PurchaseOrderID 42 with the
            ' rest Nothing keeps every row whose PURCHASEORDERID is 42.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    rows = From row In MasterData.AsEnumerable() _
                           Where (If( _
                        newItem.IsDeliveryCheckIn = True, row.Field(Of Boolean)(Fields.ISDELIVERYCHECKIN) = True, True) AndAlso If( _
                        newItem.PurchaseOrderID Is Nothing, True, row.Field(Of Integer?)(Fields.PURCHASEORDERID) = newItem.PurchaseOrderID) AndAlso If( _
                        newItem.PurchaseOrderNo Is Nothing, True, row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = newItem.PurchaseOrderNo) AndAlso If( _
                        newItem.SupplierID Is Nothing, True, row.Field(Of Integer?)(Fields.SUPPLIERID) = newItem.SupplierID)) _
                           Select row
                Catch ex As Exception
                    ' Wraps the failure with the silo name and keeps the original as
                    ' InnerException.
                    Throw New Exception("Linq filtering exception for PurchaseOrderLine_List", ex)
                End Try


                ' CopyToDataTable throws on an empty sequence, so with no matches Clone supplies
                ' the same columns and no rows; the caller gets a table either way, possibly
                ' empty.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    newItem.MasterData = rows.CopyToDataTable()
                Else
                    newItem.MasterData = MasterData.Clone()
                End If

            Else
                ' Copy duplicates both schema and rows, so the new item does not share this item's
                ' DataTable.
                newItem.MasterData = MasterData.Copy()
            End If
            Return newItem
        End Function
    End Class

    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads ISDELIVERYCHECKIN,
    ''' PURCHASEORDERID, PURCHASEORDERNO and SUPPLIERID from here, so a renamed column in the
    ''' procedure needs the matching value changed.
    ''' </summary>
    Public Module Fields

        Public BATCHPRICE As String = "BATCHPRICE"
        Public BATCHQTY As String = "BATCHQTY"
        Public BATCHSIZE As String = "BATCHSIZE"
        Public DELIVERYDEFAULTSTOCKLOCATIONNAME As String = "DELIVERYDEFAULTSTOCKLOCATIONNAME"
        Public DELIVERYQTY As String = "DELIVERYQTY"
        Public DELIVERYSTATUSNAME As String = "DELIVERYSTATUSNAME"
        Public FAULTYQTY As String = "FAULTYQTY"
        Public ISDELIVERYCHECKIN As String = "ISDELIVERYCHECKIN"
        Public ITEMQTY As String = "ITEMQTY"
        Public LINEPRICE As String = "LINEPRICE"
        Public NONDELIVERYQTY As String = "NONDELIVERYQTY"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
        Public PRODUCTCODE As String = "PRODUCTCODE"
        Public PRODUCTNAME As String = "PRODUCTNAME"
        Public PRODUCTNOTES As String = "PRODUCTNOTES"
        Public PRODUCTOPTIONNAME As String = "PRODUCTOPTIONNAME"
        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public PURCHASEORDERLINENO As String = "PURCHASEORDERLINENO"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
        Public REJECTQTY As String = "REJECTQTY"
        Public SCHEDULEDDELIVERYDATETIME As String = "SCHEDULEDDELIVERYDATETIME"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module

End Namespace
