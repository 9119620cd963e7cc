' Caches result sets of the purchase order line list stored procedure, one CacheItem per set of
' filters, in a list shared by every Get call on the instance. Get first drops expired items, then
' looks for a cached item whose data covers the request. If none is found, it calls the procedure,
' caps the rows at MaxRows and stores the new item. Only then does it narrow the rows to the
' request through ApplyLinq. The RENNONOR hourglass and max-rows callbacks are raised along the
' way.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine_List

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' BlockingCollection lets concurrent Get calls take and add items without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "PurchaseOrderLine_List"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one item has this id; ids are the fill time in ticks, so two
        ' items filled in the same tick would give False.
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' IsDeliveryCheckIn is a plain Boolean, so leaving it out passes False.
    ''' </summary>
    Public Function [Get](Optional DeliveryFromDate As Date? = Nothing,
                              Optional DeliveryToDate As Date? = Nothing,
                              Optional IsDeliveryCheckIn As Boolean = Nothing,
                              Optional PurchaseOrderID As Integer? = Nothing,
                              Optional PurchaseOrderNo As Integer? = Nothing,
                              Optional SupplierID As Integer? = Nothing) As CacheItem

      Dim retVal As CacheItem
      ' Starts with the request's filters and no MasterData; if no cached item matches, it stays
      ' that way and the fetch below runs.
      Dim dataItemFound As CacheItem = New CacheItem(DeliveryFromDate, DeliveryToDate, IsDeliveryCheckIn, PurchaseOrderID, PurchaseOrderNo, SupplierID)
      Dim errText As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

        'Remove any expired CacheItems in the list
        For n = 1 To CacheItemList.Count
          Dim toRemove As CacheItem = Nothing
          ' The loop bound is the count at the start, so each item is taken once; unexpired items
          ' go back in and expired ones are left out.
          If CacheItemList.TryTake(toRemove) AndAlso toRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(toRemove)
        Next

        'Check if a cache item list exists
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A truncated item lacks rows past MaxRows, so it cannot answer any other query and is
          ' reused only when all six filters match.
          If item.IsMaxRows Then
            'The MaxRows for this call was exceeded, were all parameters specified in both queries?
            If GeneralHelpers.ExactMatch(item.DeliveryFromDate, DeliveryFromDate) AndAlso
               GeneralHelpers.ExactMatch(item.DeliveryToDate, DeliveryToDate) AndAlso
               GeneralHelpers.ExactMatch(item.IsDeliveryCheckIn, IsDeliveryCheckIn) AndAlso
               GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) AndAlso
               GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) AndAlso
               GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
              dataItemFound = item
              Exit For
            End If
          Else
            'The MaxRows for this call was not exceeded, does minimum criteria for this query match any cached items
            If Not GeneralHelpers.ExactMatch(item.DeliveryFromDate, DeliveryFromDate) Then
              Continue For
            End If
            If Not GeneralHelpers.ExactMatch(item.DeliveryToDate, DeliveryToDate) Then
              Continue For
            End If
            ' A cached False item holds rows for both values and serves either request; a cached
            ' True item serves only True.
            If item.IsDeliveryCheckIn AndAlso Not item.IsDeliveryCheckIn = IsDeliveryCheckIn Then
              Continue For
            End If
            ' An item without this filter holds every order and ApplyLinq narrows it later; e.g.
            ' cached Nothing serves a request for 5, but cached 5 skips requests for 7 or Nothing.
            If item.PurchaseOrderID.HasValue Then
              If Not GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                Continue For
              End If
            End If
            If item.PurchaseOrderNo.HasValue Then
              If Not GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) Then
                Continue For
              End If
            End If
            If item.SupplierID.HasValue Then
              If Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                Continue For
              End If
            End If
            ' Items are scanned by latest ExpiryDateTime first, so the match that stays valid
            ' longest wins.
            dataItemFound = item
            Exit For
          End If
        Next

        'No cache item found in the list then go get data
        If dataItemFound.MasterData Is Nothing Then

          'Create static items
          dataItemFound.CacheItemID = (DateTime.Now.Ticks)
          ' Timeout, expiry and row limit are read per procedure from RENNONOR.DataLayer.
          dataItemFound.ProcName = "usp_GetPurchaseOrderLine_List"
          dataItemFound.RootName = "PurchaseOrderLine_List"
          dataItemFound.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          dataItemFound.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_List)
          dataItemFound.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_List)
          dataItemFound.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_List)

          'Set up connection and command
          Dim dbConnection As New Connection
          Dim sqlcmd As SqlClient.SqlCommand
          Dim sqlAdaptor As New SqlClient.SqlDataAdapter
          Dim masterData As New DataTable
          ' Start time in ticks, passed to Finalise for performance logging.
          Dim performanceStartDateTime As Long = DateTime.Now.Ticks

          'Set parameter values
          dataItemFound.Parameters = dataItemFound.SQLParameters

          Try
            ' Raised inside the Try so a failing callback still reaches Finalise.
            RENNONOR.ShowDALHourGlass?.Invoke()

            'Create and open connection
            dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

            'Set up command object
            sqlcmd = New SqlClient.SqlCommand() With {
                .Connection = dbConnection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = dataItemFound.QueryTimeout,
                .CommandText = dataItemFound.ProcName
            }

            'Add parameters
            sqlcmd.Parameters.AddRange(dataItemFound.SQLParameters.ToArray)

            'Associate command with Data Adaptor
            sqlAdaptor.SelectCommand = sqlcmd

            'Fill DataTable - Performance Sensitive
            masterData.BeginLoadData()
            sqlAdaptor.Fill(masterData)
            masterData.EndLoadData()

            'Check if data exceeds MaxRows
            Dim rowCount As Integer = masterData.Rows.Count
            ' Fill has already read every row; e.g. with MaxRows 500 and 620 rows returned,
            ' IsMaxRows is set and the first 500 are kept.
            If rowCount > dataItemFound.MaxRows Then
              dataItemFound.IsMaxRows = True
              masterData = masterData.AsEnumerable.Take(dataItemFound.MaxRows).CopyToDataTable
            End If

            'Finalise
            dataItemFound.MasterData = masterData
            ' Reached only after a complete fill, so a failed query never enters the cache.
            CacheItemList.Add(dataItemFound)
            dataItemFound.Finalise(errText, performanceStartDateTime, Nothing, Nothing, Nothing)

          Catch ex As SqlClient.SqlException
            ' SQL errors and other errors go to different Finalise arguments.
            dataItemFound.Finalise(errText, performanceStartDateTime, Nothing, Nothing, ex)
          Catch ex As Exception
            dataItemFound.Finalise(errText, performanceStartDateTime, Nothing, ex, Nothing)
          Finally
            'Close and dispose of connection, command and data adaptor
            dbConnection?.CloseConn()
            dbConnection.Dispose()
            sqlAdaptor.Dispose()
          End Try

          ' Failed items return as they are, without the max-rows handler or ApplyLinq.
          If Not dataItemFound.Success Then
            'No data therefore exit without further processing
            Return dataItemFound
          End If
        End If

        If dataItemFound.IsMaxRows Then
          ' Runs for both fresh and cached truncated items, so callers are told on every call.
          RENNONOR.HandleDALIsMaxRows?.Invoke(dataItemFound)
        End If

        ' The dates are left out because they must already match the cached item; the caller gets
        ' ApplyLinq's result.
        retVal = dataItemFound.ApplyLinq(IsDeliveryCheckIn, PurchaseOrderID, PurchaseOrderNo, SupplierID)
      Finally
        ' Runs on every exit, including cache hits where ShowDALHourGlass was never called.
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try
      Return retVal

    End Function

  End Class

End Namespace
