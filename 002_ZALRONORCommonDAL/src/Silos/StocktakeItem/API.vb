' Reads stocktake item rows through a stored procedure, keeping results in an in-memory cache, and
' saves a single item through another procedure. Get first removes expired entries from the shared
' collection and then looks for a cached entry whose parameters cover the request. It queries the
' database and caches the result only when no such entry exists, and it filters the chosen entry's
' rows for each request through ApplyLinq. Save sends input parameters plus an input/output item
' ID and then clears the stocktake-related caches, so later Get calls reload fresh data.
Imports ZALRONOR.Common.Helpers

Namespace Silos.StocktakeItem

  Public Class API

    ' **** IMPORTANT NOTE: 
    ' ********    '_appDbCredentials' should be part of every method, but we removed to make the constructor easier to auto-generate.
    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; entries are only added, taken out during the
    ''' purge, or cleared from outside, and are never edited in place.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeItem"

    ''' <summary>
    ''' True only when exactly one entry carries the ID, so two entries sharing an ID would report
    ''' False; IDs come from clock ticks when an entry is loaded.
    ''' </summary>
    Default Public ReadOnly Property [CacheExists](id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The Boolean optionals default to False. StocktakeID is the only parameter that is not passed
    ''' on to ApplyLinq, so cache matching alone decides it.
    ''' </summary>
    Public Function [Get](Optional [CountByUID] As Integer? = Nothing, Optional [IsNotAsPlanned] As Boolean = Nothing, Optional [IsNotEmptyLocation] As Boolean = Nothing, Optional [ProductID] As Integer? = Nothing, Optional [ProductTypeID] As Integer? = Nothing, Optional [StockLocationID] As Integer? = Nothing, Optional [StocktakeID] As Integer? = Nothing) As CacheItem

      Dim requestItem As New CacheItem([CountByUID], [IsNotAsPlanned], [IsNotEmptyLocation], [ProductID], [ProductTypeID], [StockLocationID], [StocktakeID])

      ' just a placeholder that we're very likely going to start passing in from the front-end so we can add client info to the SQL call
      Dim logData As String = Nothing

      ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' The count is captured before the loop so that each entry is taken at most once per
        ' purge, and still-valid entries are put back. Exit For covers another thread emptying the
        ' collection first.
        If Me.CacheItemList.Any(Function(expired) expired.ExpiryDateTime <= Date.Now) Then
          Dim itemCount As Integer = Me.CacheItemList.Count
          For takeIndex As Integer = 1 To itemCount
            Dim deleteItem As CacheItem = Nothing
            If Not CacheItemList.TryTake(deleteItem) Then Exit For
            If deleteItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(deleteItem)
          Next
        End If

        ' Entries with the latest expiry are checked first, so the most recently loaded matching
        ' entry wins.
        For Each item In Me.CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
          ' A truncated entry holds only part of its result set, so it can serve only a request
          ' whose every parameter matches exactly; filtering partial rows in memory could miss
          ' data.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.[CountByUID], [CountByUID]) _
            AndAlso GeneralHelpers.ExactMatch(item.[IsNotAsPlanned], [IsNotAsPlanned]) _
            AndAlso GeneralHelpers.ExactMatch(item.[IsNotEmptyLocation], [IsNotEmptyLocation]) _
            AndAlso GeneralHelpers.ExactMatch(item.[ProductID], [ProductID]) _
            AndAlso GeneralHelpers.ExactMatch(item.[ProductTypeID], [ProductTypeID]) _
            AndAlso GeneralHelpers.ExactMatch(item.[StockLocationID], [StockLocationID]) _
            AndAlso GeneralHelpers.ExactMatch(item.[StocktakeID], [StocktakeID]) _
            Then
              requestItem = item
              Exit For
            End If
          Else
            ' A complete entry with no value for a filter holds rows for every value of that
            ' filter. For example, an entry with ProductID Nothing and StocktakeID 5 can serve a
            ' request for ProductID 12 and StocktakeID 5, and ApplyLinq narrows the rows later.
            If item.[CountByUID] IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.[CountByUID], [CountByUID]) Then
              Continue For
            End If
            ' An entry loaded with False for a flag holds rows whatever the flag, so it covers
            ' both requests; an entry loaded with True covers only a True request.
            If item.[IsNotAsPlanned] AndAlso item.IsNotAsPlanned <> [IsNotAsPlanned] Then
              Continue For
            End If
            If item.[IsNotEmptyLocation] AndAlso item.IsNotEmptyLocation <> [IsNotEmptyLocation] Then
              Continue For
            End If
            If item.[ProductID] IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.[ProductID], [ProductID]) Then
              Continue For
            End If
            If item.[ProductTypeID] IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.[ProductTypeID], [ProductTypeID]) Then
              Continue For
            End If
            If item.[StockLocationID] IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.[StockLocationID], [StockLocationID]) Then
              Continue For
            End If
            ' StocktakeID must always match exactly because ApplyLinq never filters on it.
            If Not GeneralHelpers.ExactMatch(item.[StocktakeID], [StocktakeID]) Then
              Continue For
            End If
            requestItem = item
            Exit For
          End If
        Next

        ' MasterData is still Nothing only when no cached entry was chosen, so requestItem is the
        ' new item built above.
        If requestItem.MasterData Is Nothing Then
          ' The ticks value becomes the ID that CacheExists searches for.
          requestItem.CacheItemID = DateTime.Now.Ticks
          requestItem.ProcName = "usp_GetStocktakeItem"
          requestItem.RootName = "StocktakeItem"
          requestItem.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
          requestItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeItem)
          requestItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeItem)
          requestItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeItem)

          Dim dataTableStart As Long

          Dim conn As New Framework.Connection
          Dim comm As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          ' The start ticks are passed to Finalise so it can time the load.
          dataTableStart = DateTime.Now.Ticks

          ' this is our opportunity to make any parameter tweaks that don't apply to sorting/filtering
          requestItem.Parameters = requestItem.SQLParameters

          Try
            ' The hourglass is shown only when a database load actually happens.
            ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password)
            comm = New SqlClient.SqlCommand() With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = requestItem.QueryTimeout,
              .CommandText = requestItem.ProcName
            }
            ' SQLParameters builds a new list on each read, so this is a separate list from the
            ' one stored in Parameters.
            comm.Parameters.AddRange(requestItem.SQLParameters.ToArray)
            da.SelectCommand = comm
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Dim rowCount As Integer = dt.Rows.Count

            ' For example, with MaxRows 500 and 620 rows returned, the first 500 rows are kept and
            ' IsMaxRows is set, so later lookups reuse this entry only on an exact match.
            If rowCount > requestItem.MaxRows Then
              requestItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(requestItem.MaxRows).CopyToDataTable
            End If

            ' save it in our cache-- this add is threadsafe with no additional help on our part
            requestItem.MasterData = dt
            ' The entry is cached only after Fill succeeds; an exception skips this line, so
            ' failed loads are never cached.
            Me.CacheItemList.Add(requestItem)

            requestItem.Finalise(logData, dataTableStart)

          Catch ex As SqlClient.SqlException
            requestItem.Finalise(logData, dataTableStart, Nothing, Nothing, ex)
          Catch ex As Exception
            requestItem.Finalise(logData, dataTableStart, Nothing, ex, Nothing)
          Finally
            ' conn is always created with New, and closing and disposing here runs after errors
            ' too.
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try
          ' When Success is false, the unfiltered request item is returned with no data cached.
          If Not requestItem.Success Then
            Return requestItem
          End If
        End If

        ' The callback fires for fresh loads and for truncated entries served from the cache
        ' alike.
        If requestItem.IsMaxRows Then
          ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(requestItem)
        End If

        ' ApplyLinq returns a new item built from the requested filters, so the cached entry keeps
        ' its full MasterData.
        Return requestItem.ApplyLinq([CountByUID], [IsNotAsPlanned], [IsNotEmptyLocation], [ProductID], [ProductTypeID], [StockLocationID])
      Finally
        ' This runs on every exit, including cache hits where the hourglass was never shown.
        ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Errors during execution are recorded in the returned ProcResult through Finalise rather than
    ''' thrown.
    ''' </summary>
    Public Function Save(ActualItemQty As Decimal?, ProductID As Integer?, ProductOptionID As Integer?, StockLocationID As Integer?, StockTakeID As Integer?, StockTakeItemID As Integer?) As Framework.ProcResult

      ' here we go...
      Dim sqlParameters As New List(Of SqlClient.SqlParameter)

      ' important to reconcile this with the default value (if any) 
      ' AND important to reconcile always writing the data out and writing *any value*
      ' AVOID OUT PARAMETERS (use input/output instead)
      ' just a placeholder that we're very likely going to start passing in from the front-end so we can add client info to the SQL call
      Dim logData As String = Nothing

      ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ActualItemQty", SqlDbType.Decimal, ParameterDirection.Input, ActualItemQty))
        sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
        sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
        sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.Input, StockTakeID))
        ' InputOutput lets the procedure send the item ID back, and that ID is read after
        ' execution.
        sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockTakeItemID", SqlDbType.Int, ParameterDirection.InputOutput, StockTakeItemID))

        Dim saveItem As New Framework.ProcResult() With {
          .ProcName = "usp_SaveStocktakeItem",
          .RootName = "StocktakeItem",
          .Parameters = sqlParameters,
          .ProcType = Constants.Enums.ProcType.SAVE,
          .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
        }

        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim saveStart As Long

        Dim conn As New Framework.Connection
        Dim command As SqlClient.SqlCommand

        saveStart = DateTime.Now.Ticks

        Try
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          command = New SqlClient.SqlCommand() With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStocktakeItem),
            .CommandText = saveItem.ProcName
          }
          command.Parameters.AddRange(sqlParameters.ToArray)
          command.ExecuteNonQuery()

          ' The lookup uses the "@" prefix, so the name given by CreateParameter must carry it or
          ' the indexer fails.
          If command.Parameters("@" + "StockTakeItemID").Value Is DBNull.Value Then
            ' This exception is caught by the general handler below and recorded through Finalise.
            Throw New Exception("No value was returned for StockTakeItemID")
          Else
            saveItem.ReturnValue = CType(command.Parameters("@" + "StockTakeItemID").Value, Integer?)
          End If
          saveItem.Finalise(logData, saveStart)
        Catch ex As SqlClient.SqlException
          saveItem.Finalise(logData, saveStart, Nothing, Nothing, ex)
        Catch ex As System.Exception
          saveItem.Finalise(logData, saveStart, Nothing, ex, Nothing)
        Finally
          ' The caches are cleared even when the save fails, so a partial write cannot leave stale
          ' cached reads.
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return saveItem

      Finally
        ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
