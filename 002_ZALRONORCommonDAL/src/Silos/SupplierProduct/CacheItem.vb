' Describes one cached supplier product query. Its seven filter values become SqlParameter inputs,
' and ApplyLinq reuses them to narrow an already loaded MasterData table in memory. MasterData and
' cache fields such as CacheItemID and ProcName are inherited from Framework.CacheItem. MasterData
' must be loaded before ApplyLinq is called, because every branch there reads it.
Imports System.Data.SqlClient
Namespace Silos.SupplierProduct
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
    Public Property DBSearchText As String
    Public Property IsActive As Boolean
    Public Property IsProductActive As Boolean
    Public Property ProductID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property SupplierID As Integer?
    Public Property SupplierProductID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, with one input parameter per filter property. Nullable IDs
    ''' are passed as they are, so how an empty ID reaches SQL is left to ParameterHelper.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim d As New List(Of SqlParameter)

            ' Add model parameters first
            d.Add(Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
            d.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
            d.Add(Helpers.ParameterHelper.CreateParameter("IsProductActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsProductActive))
            d.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
            d.Add(Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
            d.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
            d.Add(Helpers.ParameterHelper.CreateParameter("SupplierProductID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierProductID))

            Return d
        End Get
    End Property

#End Region

#Region "Overrides"
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim d As New List(Of SqlParameter)
            d.AddRange(Me.SQLParameters)

            Return d
        End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Leaves both flags False and all IDs Nothing, which ApplyLinq treats as no restriction at
    ''' all.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(DBSearchText As String, IsActive As Boolean, IsProductActive As Boolean, ProductID As Integer?, ProductTypeID As Integer?, SupplierID As Integer?, SupplierProductID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.IsActive = IsActive
        Me.IsProductActive = IsProductActive
        Me.ProductID = ProductID
        Me.ProductTypeID = ProductTypeID
        Me.SupplierID = SupplierID
        Me.SupplierProductID = SupplierProductID
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns a new item whose MasterData holds only the matching rows; this item is left
    ''' unchanged. A False flag or an empty ID drops that condition. For example, IsActive True and
    ''' ProductID 12 with the other IDs Nothing keeps active rows for product 12 from any supplier
    ''' or type. DBSearchText is carried over but plays no part in the filter.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean, IsProductActive As Boolean, ProductID As Integer?, ProductTypeID As Integer?, SupplierID As Integer?, SupplierProductID As Integer?) As CacheItem
        ' Seeds the copy with this item's values, then overwrites the six filters and copies the
        ' inherited cache fields, so the result keeps the same search text and cache identity.
        Dim d As New CacheItem(DBSearchText, Me.IsActive, Me.IsProductActive, Me.ProductID, Me.ProductTypeID, Me.SupplierID, Me.SupplierProductID)
        d.IsActive = IsActive
        d.IsProductActive = IsProductActive
        d.ProductID = ProductID
        d.ProductTypeID = ProductTypeID
        d.SupplierID = SupplierID
        d.SupplierProductID = SupplierProductID
        d.CacheItemID = CacheItemID
        d.CacheExpiryMins = CacheExpiryMins
        d.ExpiryDateTime = ExpiryDateTime
        d.ProcName = ProcName
        d.RootName = RootName

        Dim e As CacheItem
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim x As IEnumerable(Of DataRow)
            Try
                ' Each condition reads as "not set, or set and matching". The query is deferred,
                ' so rows are read only when it is counted and copied below.
                x = From row In MasterData.AsEnumerable()
                    Where (Not d.IsActive OrElse (d.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
                    AndAlso (Not d.IsProductActive OrElse (d.IsProductActive AndAlso row.Field(Of Boolean)(Fields.ISPRODUCTACTIVE))) _
                    AndAlso (Not d.ProductID.HasValue OrElse (d.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = d.ProductID)) _
                    AndAlso (Not d.ProductTypeID.HasValue OrElse (d.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = d.ProductTypeID)) _
                    AndAlso (Not d.SupplierID.HasValue OrElse (d.SupplierID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = d.SupplierID)) _
                    AndAlso (Not d.SupplierProductID.HasValue OrElse (d.SupplierProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERPRODUCTID) = d.SupplierProductID))
                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SupplierProduct", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no matches fall through to Clone
            ' instead.
            If x IsNot Nothing AndAlso x.Count() > 0 Then
                d.MasterData = x.CopyToDataTable()
            Else
                ' Clone keeps the columns but no rows, so callers still get an empty table with
                ' the right shape.
                d.MasterData = MasterData.Clone()
            End If
        Else
            ' Copy duplicates both schema and rows, so later changes to either table stay
            ' separate.
            d.MasterData = MasterData.Copy()
        End If

        e = d
        Return e
    End Function
#End Region

End Class
End Namespace
