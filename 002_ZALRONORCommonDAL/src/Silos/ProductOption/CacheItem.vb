' Holds a cached product-option result set with the four filter values that produced it, and
' derives narrower cache items from it in memory. SQLParameters turns the current filter values
' into input parameters, and LinqParameters copies that list. ApplyLinq copies this item's cache
' metadata into a new item and fills the new item's MasterData with only the rows that match new
' IsActive, ProductID and ProductOptionID values, leaving this item's table untouched.
Namespace Silos.ProductOption
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem


    Public Property IsActive As Boolean
    Public Property ProductID As Nullable(Of Integer)
    Public Property ProductOptionID As Nullable(Of Integer)
    Public Property SupplierProductID As Nullable(Of Integer)
#Region "parameters"
    ''' <summary>
    ''' Builds a new list on every read, so callers may change it freely; each parameter is named
    ''' after its property and takes that property's current value.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get

            Dim params As New List(Of System.Data.SqlClient.SqlParameter)
            params.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
            params.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
            params.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, Me.ProductOptionID))
            params.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("SupplierProductID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierProductID))

            Return params
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameter objects that SQLParameters produced.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim Params As New List(Of System.Data.SqlClient.SqlParameter)
            Params.AddRange(SQLParameters)
            Return Params
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(IsActive As Boolean, ProductID As Nullable(Of Integer), ProductOptionID As Nullable(Of Integer), SupplierProductID As Nullable(Of Integer))
        Me.IsActive = IsActive
        Me.ProductID = ProductID
        Me.ProductOptionID = ProductOptionID
        Me.SupplierProductID = SupplierProductID
    End Sub

#End Region

    ''' <summary>
    ''' SupplierProductID is not a filter here; the new item keeps this item's value for it.
    ''' </summary>
    Public Overloads Function ApplyLinq(IsActive As Boolean, ProductID As Nullable(Of Integer), ProductOptionID As Nullable(Of Integer)) As CacheItem
        Dim filtered As New CacheItem(Me.IsActive, Me.ProductID, Me.ProductOptionID, Me.SupplierProductID)
        filtered.IsActive = IsActive
        filtered.ProductID = ProductID
        filtered.ProductOptionID = ProductOptionID

        filtered.CacheItemID = Me.CacheItemID
        filtered.CacheExpiryMins = Me.CacheExpiryMins
        filtered.ExpiryDateTime = Me.ExpiryDateTime
        filtered.ProcName = Me.ProcName
        filtered.RootName = Me.RootName

        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                ' A true IsActive keeps only rows whose ISACTIVE is true, while false applies no
                ' active test; a null ProductID or ProductOptionID likewise applies no test for
                ' that column. For example, IsActive False, ProductID 5 and ProductOptionID
                ' Nothing keep every row with PRODUCTID 5, active or not.
                filteredRows =
                From row In Me.MasterData
                  Where (
                      If(filtered.IsActive, If(Not filtered.IsActive, False, row.Field(Of Boolean)(Fields.ISACTIVE) = True), True) _
            AndAlso If(Not filtered.ProductID Is Nothing, If(Not filtered.ProductID Is Nothing, (row.Field(Of Nullable(Of Integer))(Fields.PRODUCTID) = filtered.ProductID), CType(False, Nullable(Of Boolean))), True) _
            AndAlso If(Not filtered.ProductOptionID Is Nothing, If(Not filtered.ProductOptionID Is Nothing, (row.Field(Of Nullable(Of Integer))(Fields.PRODUCTOPTIONID) = filtered.ProductOptionID), CType(False, Nullable(Of Boolean))), True)
                  )
            Select row

            Catch ex As Exception
                Throw New System.Exception("Linq filtering exception for ProductOption", ex)
            End Try
            If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                filtered.MasterData = filteredRows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so an empty result becomes a clone
                ' with the same columns and no rows.
                filtered.MasterData = Me.MasterData.Clone
            End If
        Else
            filtered.MasterData = Me.MasterData.Copy
        End If

        Return filtered

    End Function

End Class
End Namespace
