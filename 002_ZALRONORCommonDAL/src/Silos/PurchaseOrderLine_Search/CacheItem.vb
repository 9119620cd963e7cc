Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrderLine_Search

    ''' <summary>
    ''' Search results for usp_GetPurchaseOrderLine_Search. The four properties are both the
    ''' arguments sent to the procedure and the key that a cached master set is filtered against.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Properties"

        ''' <summary>
        ''' Parameter on calling usp_GetPurchaseOrderLine_Search
        ''' </summary>
        Public Property DBSearchText As String
        ''' <summary>
        ''' Parameter on calling usp_GetPurchaseOrderLine_Search
        ''' </summary>
        Public Property PurchaseOrderID As Integer?
        ''' <summary>
        ''' Parameter on calling usp_GetPurchaseOrderLine_Search
        ''' </summary>
        Public Property PurchaseOrderLineID As Integer?
        ''' <summary>
        ''' Parameter on calling usp_GetPurchaseOrderLine_Search
        ''' </summary>
        Public Property SupplierID As Integer?
        ''' <summary>
        ''' A list of the parameters to pass to SQL when the Stored Procedure is executed
        ''' </summary>
        ''' <returns>List(Of SQLParameter)</returns>
        ''' <remarks>Used for passing the parameters collection to the database</remarks>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list is built on every read, so adding to or removing from the returned
                ' list does not affect later reads.
                Dim p As New List(Of SqlParameter)

                p.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                p.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
                p.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
                p.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Return p
            End Get
        End Property

        ''' <summary>
        ''' A list of the parameters to pass to Linq when filtering from memory
        ''' </summary>
        ''' <returns>List(Of SQLParameter)</returns>
        ''' <remarks>Used for passing the parameters collection for caching</remarks>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                ' Same four parameters as SQLParameters, but in a separate list, so a caller can
                ' change one list without touching the other.
                Dim p As New List(Of SqlParameter)

                p.AddRange(SQLParameters)
                Return p
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Required so that the class can be serialized in memory, file or redis
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal DBSearchText As String, ByVal PurchaseOrderID As Integer?, ByVal PurchaseOrderLineID As Integer?, ByVal SupplierID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.PurchaseOrderID = PurchaseOrderID
            Me.PurchaseOrderLineID = PurchaseOrderLineID
            Me.SupplierID = SupplierID

        End Sub

        ''' <summary>
        ''' Take this cached master dataset and apply Linq to create a dataset of just the required sub-set
        ''' </summary>
        ''' <param name="PurchaseOrderID">Filter parameter value to use when querying the cached data 
        '''                and to match against when caching the resulting sub-set</param>
        ''' <param name="SupplierID">Filter parameter value to use when querying the cached data 
        '''                and to match against when caching the resulting sub-set</param>
        ''' <returns>Returns a new CacheItem.  CacheItem.Success indicates whether or not Linq succeeded.</returns>
        Public Function ApplyLinq(ByVal PurchaseOrderID As Integer?, ByVal SupplierID As Integer?) As CacheItem
            ' Starts from this item's search text and line ID. The two filter values are then
            ' overwritten with the arguments, so the new item is keyed by the subset it holds
            ' rather than by the master query.
            Dim linqCacheItem As New CacheItem(DBSearchText, Me.PurchaseOrderID, PurchaseOrderLineID, Me.SupplierID)
            linqCacheItem.PurchaseOrderID = PurchaseOrderID
            linqCacheItem.SupplierID = SupplierID
            ' Keeps the master's ID and expiry, so the subset expires together with the data it
            ' was cut from.
            linqCacheItem.CacheItemID = CacheItemID
            linqCacheItem.CacheExpiryMins = CacheExpiryMins
            linqCacheItem.ExpiryDateTime = ExpiryDateTime
            linqCacheItem.ProcName = ProcName
            linqCacheItem.RootName = RootName

            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
                Dim temp As IEnumerable(Of DataRow)
                Try
                    ' A Nothing filter matches every row. When a filter is set, a row whose column
                    ' is DBNull gives Nothing from the comparison and is dropped.
                    temp = (From row In MasterData.AsEnumerable()
                            Where (linqCacheItem.PurchaseOrderID Is Nothing OrElse row.Field(Of Int32?)(Fields.PURCHASEORDERID) = linqCacheItem.PurchaseOrderID) _
                               AndAlso (linqCacheItem.SupplierID Is Nothing OrElse row.Field(Of Int32?)(Fields.SUPPLIERID) = linqCacheItem.SupplierID) _
                            Select (row))
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for PurchaseOrderLine_Search", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so no matches gives Clone instead:
                ' the same columns with zero rows. For example, filtering 40 cached lines on
                ' SupplierID 7 when no line has that supplier returns an empty table, not an
                ' error.
                If Not temp Is Nothing AndAlso temp.Count > 0 Then linqCacheItem.MasterData = temp.CopyToDataTable Else linqCacheItem.MasterData = MasterData.Clone
            Else
                ' Copy rather than the same table, so changes made to the subset never alter the
                ' cached master.
                linqCacheItem.MasterData = MasterData.Copy
            End If
            Return linqCacheItem
        End Function


#End Region
    End Class

End Namespace
