' Reads and saves stock movement records through stored procedures and keeps read results in an
' in-memory cache of CacheItem objects. Get drops expired entries, then looks for a cached result
' whose filters cover the request. Only on a miss does it query the database, store the rows and
' then narrow them with ApplyLinq. Save runs the save procedure and reads back the MovementID
' output. It then clears this cache and related ones through CacheExpiry. Both methods stamp
' LastActivityDateTime and wrap database work in the show and hide hourglass callbacks.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.Movement

  Public Class API

    ''' <summary>
    ''' Every Get miss and every Save opens its own connection with these credentials; no connection
    ''' is kept between calls.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' A thread-safe collection, because Get removes and re-adds entries with TryTake/Add. It is
    ''' Friend so that other classes in the assembly, such as CacheExpiry, can clear it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one entry carries the id; zero or duplicate entries with the same
        ' id both give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal DateFrom As Date? = Nothing,
    Optional ByVal DateTo As Date? = Nothing,
    Optional ByVal IsCurrent As Boolean = False,
    Optional ByVal LocationID As Integer? = Nothing,
    Optional ByVal MovementTypeID As Integer? = Nothing,
    Optional ByVal ProductID As Integer? = Nothing,
    Optional ByVal ProductionListNo As Integer? = Nothing,
    Optional ByVal ProductTypeID As Integer? = Nothing,
    Optional ByVal PurchaseOrderNo As Integer? = Nothing,
    Optional ByVal StockLocationID As Integer? = Nothing,
    Optional ByVal StocktakeID As Integer? = Nothing,
    Optional ByVal StocktakeNo As Integer? = Nothing) As CacheItem

      Dim expiredItem As CacheItem
      Dim matchingItem As CacheItem
      ' Starts as a fresh item with the request's filters and no MasterData. If a cached entry
      ' matches, it is replaced by that entry, so a Nothing MasterData later means a database
      ' query is needed.
      Dim masterItem As CacheItem = New CacheItem(DateFrom, DateTo, IsCurrent, LocationID, MovementTypeID, ProductID, ProductionListNo, ProductTypeID, PurchaseOrderNo, StockLocationID, StocktakeID, StocktakeNo)

      ' Stays Nothing; it is only handed on to Finalise.
      Dim methodName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Cycles each entry out once, using the count taken at loop start, and re-adds only
        ' entries that have not expired. Example: three entries with one past its ExpiryDateTime
        ' leave two.
        For n = 1 To CacheItemList.Count
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
        Next

        ' Latest expiry first, so the most recently fetched matching entry wins.
        For Each matchingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' A truncated result may lack rows the caller needs, so it is reused only when every
          ' filter, nulls included, is identical.
          If matchingItem.IsMaxRows Then
            If matchingItem.DateFrom.ExactMatch(DateFrom) AndAlso
            matchingItem.DateTo.ExactMatch(DateTo) AndAlso
            matchingItem.IsCurrent.ExactMatch(IsCurrent) AndAlso
            matchingItem.LocationID.ExactMatch(LocationID) AndAlso
            matchingItem.MovementTypeID.ExactMatch(MovementTypeID) AndAlso
            matchingItem.ProductID.ExactMatch(ProductID) AndAlso
            matchingItem.ProductionListNo.ExactMatch(ProductionListNo) AndAlso
            matchingItem.ProductTypeID.ExactMatch(ProductTypeID) AndAlso
            matchingItem.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) AndAlso
            matchingItem.StockLocationID.ExactMatch(StockLocationID) AndAlso
            matchingItem.StocktakeID.ExactMatch(StocktakeID) AndAlso
            matchingItem.StocktakeNo.ExactMatch(StocktakeNo) Then

              masterItem = matchingItem
              Exit For

            End If

          Else

            ' A complete result can serve a narrower request. Dates must match exactly, but a
            ' cached null filter or a cached IsCurrent of False matches any request value.
            ' Example: cached ProductID Nothing serves a request for ProductID 5, and ApplyLinq
            ' narrows the rows afterwards.
            If matchingItem.DateFrom.ExactMatch(DateFrom) AndAlso
            matchingItem.DateTo.ExactMatch(DateTo) AndAlso
            (Not matchingItem.IsCurrent OrElse matchingItem.IsCurrent = IsCurrent) AndAlso
            (Not matchingItem.LocationID.HasValue OrElse matchingItem.LocationID.ExactMatch(LocationID)) AndAlso
            (Not matchingItem.MovementTypeID.HasValue OrElse matchingItem.MovementTypeID.ExactMatch(MovementTypeID)) AndAlso
            (Not matchingItem.ProductID.HasValue OrElse matchingItem.ProductID.ExactMatch(ProductID)) AndAlso
            (Not matchingItem.ProductionListNo.HasValue OrElse matchingItem.ProductionListNo.ExactMatch(ProductionListNo)) AndAlso
            (Not matchingItem.ProductTypeID.HasValue OrElse matchingItem.ProductTypeID.ExactMatch(ProductTypeID)) AndAlso
            (Not matchingItem.PurchaseOrderNo.HasValue OrElse matchingItem.PurchaseOrderNo.ExactMatch(PurchaseOrderNo)) AndAlso
            (Not matchingItem.StockLocationID.HasValue OrElse matchingItem.StockLocationID.ExactMatch(StockLocationID)) AndAlso
            (Not matchingItem.StocktakeID.HasValue OrElse matchingItem.StocktakeID.ExactMatch(StocktakeID)) AndAlso
            (Not matchingItem.StocktakeNo.HasValue OrElse matchingItem.StocktakeNo.ExactMatch(StocktakeNo)) Then

              masterItem = matchingItem
              Exit For

            End If

          End If

        Next

        ' No usable cached entry was found.
        If masterItem.MasterData Is Nothing Then

          ' The tick count gives the entry a practically unique id, which is what CacheExists
          ' looks up.
          masterItem.CacheItemID = DateTime.Now.Ticks
          masterItem.ProcName = "usp_GetMovement"
          masterItem.RootName = "Movement"
          masterItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          ' The timeout, expiry and row limit all come from per-procedure settings keyed by
          ' usp_GetMovement.
          masterItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement)
          masterItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement)
          masterItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement)

          Dim connection As New Connection
          Dim command As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim executionStartTicks As Long = Date.Now.Ticks
          masterItem.Parameters = masterItem.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

            command = New SqlCommand() With {
             .Connection = connection.Conn,
             .CommandType = CommandType.StoredProcedure,
             .CommandTimeout = masterItem.QueryTimeout,
             .CommandText = masterItem.ProcName
            }
            command.Parameters.AddRange(masterItem.SQLParameters.ToArray)

            adapter.SelectCommand = command
            ' Load mode suspends notifications and index maintenance while Fill adds rows, and
            ' EndLoadData restores them.
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()
            Dim rowCount = dt.Rows.Count
            ' Example: with MaxRows 1000 and 1500 rows returned, only the first 1000 are kept and
            ' the entry is flagged. The flag means only an exact filter match will reuse it.
            If rowCount > masterItem.MaxRows Then
              masterItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(masterItem.MaxRows).CopyToDataTable
            End If
            masterItem.MasterData = dt
            ' Only a successful fill reaches the cache; a failed query leaves nothing cached.
            CacheItemList.Add(masterItem)

            ' Finalise records the outcome and timing; the sql-exception and general-exception
            ' slots stay empty on success.
            masterItem.Finalise(methodName, executionStartTicks, Nothing, Nothing, Nothing)

          Catch ex As SqlException

            ' SQL errors go in their own argument slot, apart from other exceptions.
            masterItem.Finalise(methodName, executionStartTicks, Nothing, Nothing, ex)

          Catch ex As Exception

            masterItem.Finalise(methodName, executionStartTicks, Nothing, ex, Nothing)

          Finally

            ' Runs on success and failure so the connection and adapter are always released.
            If connection IsNot Nothing Then connection.CloseConn()
            connection.Dispose()
            adapter.Dispose()

          End Try

          ' On failure the unfiltered item is returned at once, skipping the max-rows handler and
          ' ApplyLinq.
          If Not masterItem.Success Then Return masterItem

        End If

        ' Fires for cached hits as well as fresh queries whenever the stored result was truncated.
        If masterItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(masterItem)
        End If

        ' Narrows the shared cached rows to this request's filters. DateFrom and DateTo are not
        ' passed because matching already required them to be equal.
        Return masterItem.ApplyLinq(IsCurrent,
                              LocationID,
                              MovementTypeID,
                              ProductID,
                              ProductionListNo,
                              ProductTypeID,
                              PurchaseOrderNo,
                              StockLocationID,
                              StocktakeID,
                              StocktakeNo)


      Finally

        ' Runs on every exit from Get, including the early failure return and cache hits where the
        ' hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    Public Function Save(ByVal ItemQty As Decimal?,
    ByVal MovementDateTime As Date?,
    ByVal MovementID As Integer?,
    ByVal MovementTypeID As Integer?,
    ByVal Notes As String,
    ByVal ProductID As Integer?,
    ByVal ProductOptionID As Integer?,
    ByVal PurchaseOrderCreditLineID As Integer?,
    ByVal PurchaseOrderLineID As Integer?,
    ByVal StockLocationID As Integer?,
    ByVal StocktakeID As Integer?) As ProcResult

      Dim parameters As New List(Of SqlParameter)
      Dim methodName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        parameters.Add(ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
        parameters.Add(ParameterHelper.CreateParameter("MovementDateTime", SqlDbType.DateTime, ParameterDirection.Input, MovementDateTime))
        ' InputOutput: the caller's MovementID goes in and the procedure's value is read back
        ' after execution.
        parameters.Add(ParameterHelper.CreateParameter("MovementID", SqlDbType.Int, ParameterDirection.InputOutput, MovementID))
        parameters.Add(ParameterHelper.CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, MovementTypeID))
        parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        parameters.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
        parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderCreditLineID))
        parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
        parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
        parameters.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))

        Dim procResult As New ProcResult With {
        .ProcName = "usp_SaveMovement",
        .RootName = "Movement",
        .Parameters = parameters,
        .ProcType = ProcType.SAVE,
        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
      }

        ' Shown before the connection opens and hidden in the outer Finally whatever the outcome.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim connection As New Connection
        Dim command As SqlCommand
        Dim executionStartTicks As Long = Date.Now.Ticks

        Try

          connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          command = New SqlCommand() With {
           .Connection = connection.Conn,
           .CommandType = CommandType.StoredProcedure,
           .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveMovement),
           .CommandText = procResult.ProcName
          }
          command.Parameters.AddRange(parameters.ToArray)

          ' The procedure returns no rows; the result comes only through the MovementID output
          ' parameter.
          command.ExecuteNonQuery()

          ' A DBNull output counts as failure. The throw lands in the general catch, so the caller
          ' sees it through procResult, not as an exception.
          If command.Parameters("@MovementID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for MovementID")
          Else
            ' ReturnValue is set only when the output holds a value.
            procResult.ReturnValue = CType(command.Parameters("@MovementID").Value, Integer?)
          End If

          procResult.Finalise(methodName, executionStartTicks, Nothing, Nothing, Nothing)

        Catch ex As SqlException

          procResult.Finalise(methodName, executionStartTicks, Nothing, Nothing, ex)

        Catch ex As Exception

          procResult.Finalise(methodName, executionStartTicks, Nothing, ex, Nothing)

        Finally

          ' Inside Finally, so dependent caches are cleared after every attempt to run the save,
          ' successful or not. Later Get calls then re-query.
          CacheExpiry.ExpireSaveRelatedCache()

          If connection IsNot Nothing Then connection.CloseConn()
          connection.Dispose()

        End Try

        ' Errors are reported inside procResult rather than thrown to the caller.
        Return procResult

      Finally

        RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function


  End Class

End Namespace
