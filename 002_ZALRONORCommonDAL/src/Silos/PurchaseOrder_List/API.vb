' Serves purchase-order list queries from an in-memory cache, calling the
' usp_GetPurchaseOrder_List stored procedure only when no cached result matches the caller's
' filter values. Get first drops expired entries from the shared BlockingCollection. It then looks
' for an entry whose nine filter values all match. On a miss it loads the data, caps it at the
' configured row limit and stores the new CacheItem in the same collection. CacheItem carries both
' the filter values, which act as the cache key, and the SqlParameter list built from them, while
' Fields holds the result column names.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrder_List

  Public Class API

    ''' <summary>
    ''' Used to open a new connection each time Get finds no cached match.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Per-instance store of loaded results: Get purges expired entries from it and adds new ones,
    ''' and CacheExists reads it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_List"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one entry carries the id, so zero or duplicate entries give False;
    ''' ids come from DateTime.Now.Ticks when an entry is loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Filters left as Nothing stay null in both the cache key and the parameters.
    ''' IsDeliveryCheckin is a plain Boolean, so Nothing becomes False and it is always sent as a
    ''' bit value.
    ''' </summary>
    Public Function [Get](
      Optional ByVal DeliveryFromDate? As Date = Nothing,
      Optional ByVal DeliveryToDate? As Date = Nothing,
      Optional ByVal OrderFromDate? As Date = Nothing,
      Optional ByVal OrderToDate? As Date = Nothing,
      Optional ByVal IsDeliveryCheckin As Boolean = Nothing,
      Optional ByVal OrderStatusID? As Integer = Nothing,
      Optional ByVal PurchaseByUID? As Integer = Nothing,
      Optional ByVal PurchaseOrderNo? As Integer = Nothing,
      Optional ByVal SupplierID? As Integer = Nothing
    ) As CacheItem
      ' Built up front so that a miss can be filled in below; a cache hit replaces it with the
      ' stored entry.
      Dim CacheItem As New ZALRONOR.Common.DAL.Silos.PurchaseOrder_List.CacheItem(
        DeliveryFromDate,
        DeliveryToDate,
        OrderFromDate,
        OrderToDate,
        IsDeliveryCheckin,
        OrderStatusID,
        PurchaseByUID,
        PurchaseOrderNo,
        SupplierID
      )
      Dim infoMessage As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ' The upper bound is read once, so each item present at the start is taken exactly once:
        ' unexpired items go back on the end and expired ones are dropped. For example, three
        ' items with one expired leave two.
        For n = 1 To CacheItemList.Count
          Dim oldItem As CacheItem = Nothing
          If CacheItemList.TryTake(oldItem) AndAlso oldItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(oldItem)
        Next

        ' Newest expiry first, so when several entries match, the most recently loaded one is
        ' reused.
        For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A row-capped entry is reused only when every filter matches through ExactMatch;
          ' otherwise the scan moves on.
          If existingItem.IsMaxRows Then
            If existingItem.DeliveryFromDate.ExactMatch(DeliveryFromDate) AndAlso
               existingItem.DeliveryToDate.ExactMatch(DeliveryToDate) AndAlso
               existingItem.OrderFromDate.ExactMatch(OrderFromDate) AndAlso
               existingItem.OrderToDate.ExactMatch(OrderToDate) AndAlso
               existingItem.IsDeliveryCheckin.ExactMatch(IsDeliveryCheckin) AndAlso
               existingItem.OrderStatusID.ExactMatch(OrderStatusID) AndAlso
               existingItem.PurchaseByUID.ExactMatch(PurchaseByUID) AndAlso
               existingItem.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) AndAlso
               existingItem.SupplierID.ExactMatch(SupplierID) Then
              CacheItem = existingItem
              Exit For
            End If
          Else
            ' Each mismatch moves to the next entry, so only a full match reaches the Exit For
            ' below and stops the scan. IsDeliveryCheckin is compared with = because it is not
            ' nullable.
            If Not existingItem.DeliveryFromDate.ExactMatch(DeliveryFromDate) Then
              Continue For
            ElseIf Not existingItem.DeliveryToDate.ExactMatch(DeliveryToDate) Then
              Continue For
            ElseIf Not existingItem.OrderFromDate.ExactMatch(OrderFromDate) Then
              Continue For
            ElseIf Not existingItem.OrderToDate.ExactMatch(OrderToDate) Then
              Continue For
            ElseIf Not existingItem.IsDeliveryCheckin = IsDeliveryCheckin Then
              Continue For
            ElseIf Not existingItem.OrderStatusID.ExactMatch(OrderStatusID) Then
              Continue For
            ElseIf Not existingItem.PurchaseByUID.ExactMatch(PurchaseByUID) Then
              Continue For
            ElseIf Not existingItem.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) Then
              Continue For
            ElseIf Not existingItem.SupplierID.ExactMatch(SupplierID) Then
              Continue For
            Else
              CacheItem = existingItem
            End If

            Exit For
          End If
        Next

        ' Still Nothing means no cached entry matched, so the stored procedure runs with the
        ' caller's filters.
        If CacheItem.MasterData Is Nothing Then
          ' The tick count becomes the id that CacheExists looks up.
          CacheItem.CacheItemID = DateTime.Now.Ticks
          CacheItem.ProcName = "usp_GetPurchaseOrder_List"
          CacheItem.RootName = "PurchaseOrder_List"
          CacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          ' Timeout, expiry and row limit are read per procedure from DataLayer settings.
          CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_List)
          CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_List)
          CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_List)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim dataAdapter As New SqlDataAdapter()
          Dim masterTable As New DataTable
          Dim StartTime As Long = DateTime.Now.Ticks

          ' SQLParameters builds a new list on each read, so Parameters and the command hold
          ' separate SqlParameter objects; ADO.NET lets a parameter belong to only one collection.
          CacheItem.Parameters = CacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = CacheItem.QueryTimeout,
              .CommandText = CacheItem.ProcName
            }
            cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
            dataAdapter.SelectCommand = cmd

            ' BeginLoadData suspends notifications, index upkeep and constraints while Fill adds
            ' rows; EndLoadData turns them back on.
            masterTable.BeginLoadData()

            dataAdapter.Fill(masterTable)

            masterTable.EndLoadData()

            Dim RowCount As Integer = masterTable.Rows.Count
            ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and the first 500
            ' rows are kept. If MaxRows is Nothing, the nullable comparison yields Nothing, which
            ' If treats as False, so nothing is cut.
            If RowCount > CacheItem.MaxRows Then
              CacheItem.IsMaxRows = True
              masterTable = masterTable.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
            End If

            CacheItem.MasterData = masterTable

            ' Added only after MasterData is set. A failed load never enters the cache, and the
            ' next call queries again.
            CacheItemList.Add(CacheItem)

            CacheItem.Finalise(infoMessage, StartTime)
          Catch ex As SqlException
            ' SqlException and other exceptions go to different optional slots of Finalise.
            CacheItem.Finalise(infoMessage, StartTime, , , ex)
          Catch ex As Exception
            CacheItem.Finalise(infoMessage, StartTime, , ex)
          Finally
            ' Runs whether or not the load succeeded.
            conn?.CloseConn()
            conn.Dispose()
            dataAdapter.Dispose()
          End Try

          ' A failed load returns before the max-rows hook. The outer Finally still hides the busy
          ' indicator.
          If Not CacheItem.Success Then Return CacheItem
        End If

        ' Applies to both reused and freshly loaded entries, so a cached capped result raises the
        ' hook again.
        If CacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
        End If

        Return CacheItem

      Finally
        ' Runs on every path, including cache hits where the indicator was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Module Fields
    Public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
    Public ISDELIVERYCHECKIN As String = "ISDELIVERYCHECKIN"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public ORDERSTATUSID As String = "ORDERSTATUSID"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public PURCHASEBYUID As String = "PURCHASEBYUID"
    Public PURCHASEBYUSERINITIALS As String = "PURCHASEBYUSERINITIALS"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
    Public SCHEDULEDDELIVERYDATETIME As String = "SCHEDULEDDELIVERYDATETIME"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TOTALEXCVAT As String = "TOTALEXCVAT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

  End Module

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' The filter values serve both as the cache key compared in Get and as the stored procedure's
  ''' inputs.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

    Property DeliveryFromDate As Date?
    Property DeliveryToDate As Date?
    Property OrderFromDate As Date?
    Property OrderToDate As Date?
    Property IsDeliveryCheckin As Boolean
    Property OrderStatusID As Integer?
    Property PurchaseByUID As Integer?
    Property PurchaseOrderNo As Integer?
    Property SupplierID As Integer?

    Public Sub New()
    End Sub

    Public Sub New(
      ByVal DeliveryFromDate? As Date,
      ByVal DeliveryToDate? As Date,
      ByVal OrderFromDate? As Date,
      ByVal OrderToDate? As Date,
      ByVal IsDeliveryCheckin As Boolean,
      ByVal OrderStatusID? As Integer,
      ByVal PurchaseByUID? As Integer,
      ByVal PurchaseOrderNo? As Integer,
      ByVal SupplierID? As Integer
    )
      Me.DeliveryFromDate = DeliveryFromDate
      Me.DeliveryToDate = DeliveryToDate
      Me.OrderFromDate = OrderFromDate
      Me.OrderToDate = OrderToDate
      Me.IsDeliveryCheckin = IsDeliveryCheckin
      Me.OrderStatusID = OrderStatusID
      Me.PurchaseByUID = PurchaseByUID
      Me.PurchaseOrderNo = PurchaseOrderNo
      Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Builds a new list on each read, one input parameter per filter, in the same order as the
    ''' filter properties.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim newList As New List(Of SqlParameter)

        newList.Add(CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate))
        newList.Add(CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate))
        newList.Add(CreateParameter("OrderFromDate", SqlDbType.Date, ParameterDirection.Input, OrderFromDate))
        newList.Add(CreateParameter("OrderToDate", SqlDbType.Date, ParameterDirection.Input, OrderToDate))
        newList.Add(CreateParameter("IsDeliveryCheckin", SqlDbType.Bit, ParameterDirection.Input, IsDeliveryCheckin))
        newList.Add(CreateParameter("OrderStatusID", SqlDbType.Int, ParameterDirection.Input, OrderStatusID))
        newList.Add(CreateParameter("PurchaseByUID", SqlDbType.Int, ParameterDirection.Input, PurchaseByUID))
        newList.Add(CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
        newList.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

        Return newList
      End Get
    End Property

    ''' <summary>
    ''' A separate list built from a fresh SQLParameters read, so changing it does not affect the
    ''' cached entry.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim newList As New List(Of SqlParameter)
        newList.AddRange(SQLParameters)
        Return newList
      End Get
    End Property
  End Class
End Namespace
