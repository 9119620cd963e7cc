' Holds the filter values for a cached movement query, turns them into stored-procedure
' parameters, and derives narrower items from an already loaded one without another database call.
' SQLParameters maps each of the twelve filter properties to an input parameter, and
' LinqParameters returns a copy of that list. ApplyLinq copies the item's cache settings and keeps
' its date range. It then puts in new filter values and filters the inherited MasterData table in
' memory, reading columns by the names in Fields.
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data

Namespace Silos.Movement
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' DateFrom and DateTo are sent as parameters but play no part in the in-memory filter, and
    ''' ApplyLinq carries them over unchanged.
    ''' </summary>
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    ''' <summary>
    ''' False means no filter on the current flag, and True keeps only rows whose ISCURRENT column
    ''' is True.
    ''' </summary>
    Public Property IsCurrent As Boolean
    ''' <summary>
    ''' Each nullable filter below matches every row when Nothing; otherwise it keeps rows whose
    ''' same-named column equals the value.
    ''' </summary>
    Public Property LocationID As Integer?
    Public Property MovementTypeID As Integer?
    Public Property ProductID As Integer?
    Public Property ProductionListNo As Integer?
    Public Property ProductTypeID As Integer?
    Public Property PurchaseOrderNo As Integer?
    Public Property StockLocationID As Integer?
    Public Property StocktakeID As Integer?
    Public Property StocktakeNo As Integer?

    ''' <summary>
    ''' Built afresh on each read, so a caller can change the returned list without affecting later
    ''' reads; entries follow the property declaration order.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result = New List(Of SqlClient.SqlParameter)

        result.Add(CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
        result.Add(CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
        result.Add(CreateParameter("IsCurrent", SqlDbType.Bit, ParameterDirection.Input, IsCurrent))
        result.Add(CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        result.Add(CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, MovementTypeID))
        result.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        result.Add(CreateParameter("ProductionListNo", SqlDbType.Int, ParameterDirection.Input, ProductionListNo))
        result.Add(CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
        result.Add(CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
        result.Add(CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
        result.Add(CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
        result.Add(CreateParameter("StocktakeNo", SqlDbType.Int, ParameterDirection.Input, StocktakeNo))

        Return result
      End Get
    End Property

    ''' <summary>
    ''' Each read copies the twelve entries of a fresh SQLParameters list into another new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result = New List(Of SqlClient.SqlParameter)

        result.AddRange(SQLParameters)

        Return result
      End Get
    End Property

    ''' <summary>
    ''' Leaves every filter at its default: no dates, IsCurrent False and all IDs Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(DateFrom As Date?, DateTo As Date?, IsCurrent As Boolean, LocationID As Integer?, MovementTypeID As Integer?, ProductID As Integer?, ProductionListNo As Integer?, ProductTypeID As Integer?, PurchaseOrderNo As Integer?, StockLocationID As Integer?, StocktakeID As Integer?, StocktakeNo As Integer?)
      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
      Me.IsCurrent = IsCurrent
      Me.LocationID = LocationID
      Me.MovementTypeID = MovementTypeID
      Me.ProductID = ProductID
      Me.ProductionListNo = ProductionListNo
      Me.ProductTypeID = ProductTypeID
      Me.PurchaseOrderNo = PurchaseOrderNo
      Me.StockLocationID = StockLocationID
      Me.StocktakeID = StocktakeID
      Me.StocktakeNo = StocktakeNo
    End Sub

    ''' <summary>
    ''' Takes no date arguments, so the derived item always carries this item's DateFrom and DateTo;
    ''' CacheItemID, expiry and procedure details are also copied across.
    ''' </summary>
    Public Function ApplyLinq(IsCurrent As Boolean, LocationID As Integer?, MovementTypeID As Integer?, ProductID As Integer?, ProductionListNo As Integer?, ProductTypeID As Integer?, PurchaseOrderNo As Integer?, StockLocationID As Integer?, StocktakeID As Integer?, StocktakeNo As Integer?) As CacheItem
      ' Starts from a full copy of this item's filters, then every filter except the two dates is
      ' overwritten with the arguments.
      Dim result = New CacheItem(Me.DateFrom, Me.DateTo, Me.IsCurrent, Me.LocationID, Me.MovementTypeID, Me.ProductID, Me.ProductionListNo, Me.ProductTypeID, Me.PurchaseOrderNo, Me.StockLocationID, Me.StocktakeID, Me.StocktakeNo)
      result.IsCurrent = IsCurrent
      result.LocationID = LocationID
      result.MovementTypeID = MovementTypeID
      result.ProductID = ProductID
      result.ProductionListNo = ProductionListNo
      result.ProductTypeID = ProductTypeID
      result.PurchaseOrderNo = PurchaseOrderNo
      result.StockLocationID = StockLocationID
      result.StocktakeID = StocktakeID
      result.StocktakeNo = StocktakeNo
      result.CacheItemID = Me.CacheItemID
      result.CacheExpiryMins = Me.CacheExpiryMins
      result.ExpiryDateTime = Me.ExpiryDateTime
      result.ProcName = Me.ProcName
      result.RootName = Me.RootName
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim newMasterData As IEnumerable(Of DataRow)
        Try
          ' Example: with IsCurrent False, ProductID 5 and all other filters Nothing, only rows
          ' whose PRODUCTID is 5 are kept. The query is deferred, so row values are read only when
          ' Count and CopyToDataTable below enumerate it.
          newMasterData = From row In Me.MasterData
                          Where (result.IsCurrent = False OrElse (result.IsCurrent AndAlso row.Field(Of Boolean)(Fields.ISCURRENT))) AndAlso
                                (result.LocationID Is Nothing OrElse (result.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = result.LocationID)) AndAlso
                                (result.MovementTypeID Is Nothing OrElse (result.MovementTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.MOVEMENTTYPEID) = result.MovementTypeID)) AndAlso
                                (result.ProductID Is Nothing OrElse (result.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = result.ProductID)) AndAlso
                                (result.ProductionListNo Is Nothing OrElse (result.ProductionListNo.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTIONLISTNO) = result.ProductionListNo)) AndAlso
                                (result.ProductTypeID Is Nothing OrElse (result.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = result.ProductTypeID)) AndAlso
                                (result.PurchaseOrderNo Is Nothing OrElse (result.PurchaseOrderNo.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = result.PurchaseOrderNo)) AndAlso
                                (result.StockLocationID Is Nothing OrElse (result.StockLocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONID) = result.StockLocationID)) AndAlso
                                (result.StocktakeID Is Nothing OrElse (result.StocktakeID.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKTAKEID) = result.StocktakeID)) AndAlso
                                (result.StocktakeNo Is Nothing OrElse (result.StocktakeNo.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKTAKENO) = result.StocktakeNo))
                          Select row
        Catch ex As Exception
          ' Wraps an error raised while building the query, keeping the original as the inner
          ' exception.
          Throw New Exception("Linq filtering exception for Movement", ex)
        End Try
        ' CopyToDataTable throws on a sequence with no rows, so an empty match takes the Clone
        ' branch, which gives a table with the same columns and no rows.
        If newMasterData IsNot Nothing AndAlso newMasterData.Count > 0 Then
          result.MasterData = newMasterData.CopyToDataTable
        Else
          result.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates schema and rows; with the two branches above, the derived item always
        ' gets its own table, and changes to it don't reach this item's MasterData.
        result.MasterData = Me.MasterData.Copy
      End If
      Return result
    End Function
  End Class
End Namespace
