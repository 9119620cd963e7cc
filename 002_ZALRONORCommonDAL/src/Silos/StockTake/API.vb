' Reads, saves and deletes stock takes through stored procedures, and keeps read results in an
' in-memory cache of CacheItem objects. Get first drops expired entries and then reuses the
' latest-expiring entry whose StocktakeID matches. Only on a miss does it open a connection, fill
' a DataTable, cap it at MaxRows and add it to the cache. Save and Delete run their procedures
' directly and then empty the stock-take-related caches through CacheExpiry, whether the call
' succeeded or not. Every public call stamps RENNONOR.LastActivityDateTime and calls the DAL
' hourglass hide callback from an outer Finally.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockTake
Public Class API
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

  ''' <summary>
  ''' Shared by all Get calls on this instance; BlockingCollection lets several threads use TryTake
  ''' and Add while Get rotates items through it.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "StockTake"

  ' Returns true when an item exists in the cache with the same CacheItemID.
  Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
      ' Counts the matches instead of testing for any, so two items with the same id would report
      ' False; Get assigns ids from DateTime.Now.Ticks.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region "Gets"

  ''' <summary>
  ''' Errors are recorded on the returned item rather than thrown; a Nothing id is passed on
  ''' unchanged as the procedure parameter and compared by GeneralHelpers.ExactMatch like any other
  ''' value.
  ''' </summary>
  Public Function [Get](Optional ByVal StocktakeID As Integer? = Nothing) As CacheItem
    ' Starts as an unloaded candidate; it is replaced if a cached match is found, otherwise it is
    ' loaded and becomes the new cache entry.
    Dim candidateCacheItem As New CacheItem(StocktakeID)

    Dim Proc_SQL As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' Delete cache items with an expiry date in the past. 
      Dim pendingCount As Integer = CacheItemList.Count
      ' Takes exactly the count seen at the start and puts back each unexpired item, so every item
      ' is examined once; with the collection's default queue ordering, re-added items go to the
      ' back and are not revisited. TryTake fails if the collection was emptied meanwhile, for
      ' example by a cache expiry, and the loop then stops.
      For i As Integer = 1 To pendingCount
        Dim existingItem As CacheItem = Nothing
        If Not CacheItemList.TryTake(existingItem) Then Exit For
        ' An item that expires exactly now is dropped, because only strictly later expiries are
        ' kept.
        If existingItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(existingItem)
      Next

      ' Find live items.
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' Items are visited latest expiry first, so the most recently loaded match wins; both
        ' branches take the first item with a matching StocktakeID, so truncated and complete
        ' results are reused alike.
        If item.IsMaxRows Then
          If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
            candidateCacheItem = item
            Exit For
          End If
        Else
          If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
            candidateCacheItem = item
            Exit For
          End If
        End If
      Next

      ' Items this method caches already hold MasterData, so reaching here means no cached match
      ' was found and the fresh candidate must be loaded.
      If candidateCacheItem.MasterData Is Nothing Then
        ' Update cache settings after failing to locate an item which exactly matches the request.
        candidateCacheItem.CacheItemID = DateTime.Now.Ticks
        ' The CacheItemID set just above is the current tick count, which CacheExists looks up;
        ' the timeout, expiry and row cap are read per procedure from RENNONOR.DataLayer.
        candidateCacheItem.ProcName = "usp_GetStockTake"
        candidateCacheItem.RootName = "StockTake"
        candidateCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
        candidateCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTake)
        candidateCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTake)
        candidateCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTake)

        ' Load cache from database.
        Dim cn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter()
        Dim dt As New DataTable
        ' Start tick count, handed to Finalise together with the outcome.
        Dim fromDb As Long = DateTime.Now.Ticks
        ' SQLParameters builds a new list on each read, so the list stored here and the one added
        ' to the command are separate objects.
        candidateCacheItem.Parameters = candidateCacheItem.SQLParameters

        Try
          ' Shown only when the database is hit; the matching hide runs in the outer Finally, so
          ' it also fires for cache hits.
          RENNONOR.ShowDALHourGlass?.Invoke()

          cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          cmd = New SqlClient.SqlCommand With {
            .Connection = cn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = candidateCacheItem.QueryTimeout,
            .CommandText = candidateCacheItem.ProcName
          }
          cmd.Parameters.AddRange(candidateCacheItem.SQLParameters.ToArray)

          da.SelectCommand = cmd
          ' Suspends notifications, index upkeep and constraint checks while Fill loads rows;
          ' EndLoadData restores them.
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          ' Handle cases where MaxRows limits the number of rows returned.
          If dt.Rows.Count > candidateCacheItem.MaxRows Then
            ' Example: with MaxRows 500 and 620 rows returned, the flag is set and only the first
            ' 500 rows are kept. If MaxRows were 0 and any row came back, Take yields nothing,
            ' CopyToDataTable throws on the empty sequence, and control ends in the general
            ' Exception catch.
            candidateCacheItem.IsMaxRows = True
            dt = dt.AsEnumerable().Take(candidateCacheItem.MaxRows).CopyToDataTable()
          End If

          candidateCacheItem.MasterData = dt
          ' Only reached after a successful Fill, so a failed load never enters the cache.
          CacheItemList.Add(candidateCacheItem)
          candidateCacheItem.Finalise(Proc_SQL, fromDb, Nothing, Nothing, Nothing)

        Catch ex As SqlClient.SqlException
          ' A SqlException goes in the last Finalise argument and any other exception in the one
          ' before it, which keeps database errors apart from general ones.
          candidateCacheItem.Finalise(Proc_SQL, fromDb, Nothing, Nothing, ex)
        Catch ex As Exception
          candidateCacheItem.Finalise(Proc_SQL, fromDb, Nothing, ex, Nothing)
        Finally
          ' Close connection.
          cn?.CloseConn()
          cn.Dispose()
          da.Dispose()
        End Try

        ' Abort if failed.
        If Not candidateCacheItem.Success Then Return candidateCacheItem
      End If

      ' Reached on cache hits and on successful loads, so the handler hears about truncated data
      ' either way.
      If candidateCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(candidateCacheItem)
      Return candidateCacheItem

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

#Region "Saves"

  ''' <summary>
  ''' Inserts or updates a stock take. StockTakeID is InputOutput, so a Nothing id lets the
  ''' procedure assign one, and the id the procedure leaves in the parameter is returned as
  ''' ReturnValue.
  ''' </summary>
  Public Function Save(ByVal LocationID As Int32?, ByVal StockTakeID As Int32?, ByVal StockTakeTypeID As Int32?) As Framework.ProcResult
    Dim result As Framework.ProcResult
    Dim SQLParameters As New List(Of SqlClient.SqlParameter)

    Dim Proc_SQL As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' Add parameters to array
      SQLParameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
      SQLParameters.Add(ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.InputOutput, StockTakeID))
      SQLParameters.Add(ParameterHelper.CreateParameter("StockTakeTypeID", SqlDbType.Int, ParameterDirection.Input, StockTakeTypeID))

      ' PerformanceLogThreshold: defined in web.config. If exceeded in production, an entry is created in the Event Log.
      result = New Framework.ProcResult With {
        .ProcName = "usp_SaveStockTake",
        .RootName = "StockTake",
        .Parameters = SQLParameters,
        .ProcType = Constants.Enums.ProcType.SAVE,
        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
      }

      ' Shown before the connection opens; the outer Finally hides it even if opening fails.
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim cn As New Framework.Connection
      Dim cmd As SqlClient.SqlCommand
      Dim fromDb As Long = DateTime.Now.Ticks

      Try
        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
        cmd = New SqlClient.SqlCommand With {
          .Connection = cn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockTake),
          .CommandText = result.ProcName
        }
        cmd.Parameters.AddRange(SQLParameters.ToArray)
        cmd.ExecuteNonQuery()
        ' The output is looked up by its @-prefixed name. A NULL id counts as failure: the thrown
        ' exception lands in the general catch and is recorded through Finalise rather than
        ' escaping.
        If cmd.Parameters("@StockTakeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for StockTakeID")
        result.ReturnValue = CType(cmd.Parameters("@StockTakeID").Value, Integer?)
        result.Finalise(Proc_SQL, fromDb, Nothing, Nothing, Nothing)

      Catch ex As SqlClient.SqlException
        result.Finalise(Proc_SQL, fromDb, Nothing, Nothing, ex)
      Catch ex As Exception
        result.Finalise(Proc_SQL, fromDb, Nothing, ex, Nothing)
      Finally
        ' Runs on success and failure alike, before the connection closes, and empties every cache
        ' a saved stock take can make stale, including this class's own list.
        CacheExpiry.ExpireSaveRelatedCache()
        ' Close connection.
        cn?.CloseConn()
        cn.Dispose()
      End Try

      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

#Region "Deletes"

  ''' <summary>
  ''' Deletes one stock take by id and reports the outcome in a ProcResult; errors are recorded
  ''' there rather than thrown.
  ''' </summary>
  Public Function Delete(ByVal StockTakeID As Int32?) As Framework.ProcResult
    Dim result As Framework.ProcResult
    Dim SQLParameters As New List(Of SqlClient.SqlParameter)

    Dim Proc_SQL As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' Add parameters to array
      SQLParameters.Add(ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.Input, StockTakeID))

      ' PerformanceLogThreshold: defined in web.config. If exceeded in production, an entry is created in the Event Log.
      result = New Framework.ProcResult With {
        .ProcName = "usp_DeleteStockTake",
        .RootName = "StockTake",
        .Parameters = SQLParameters,
        .ProcType = Constants.Enums.ProcType.DELETE,
        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
      }

      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim cn As New Framework.Connection
      Dim cmd As SqlClient.SqlCommand
      Dim fromDb As Long = DateTime.Now.Ticks

      Try
        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
        cmd = New SqlClient.SqlCommand With {
          .Connection = cn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteStockTake),
          .CommandText = result.ProcName
        }
        cmd.Parameters.AddRange(SQLParameters.ToArray)
        cmd.ExecuteNonQuery()
        result.Finalise(Proc_SQL, fromDb, Nothing, Nothing, Nothing)

      Catch ex As SqlClient.SqlException
        result.Finalise(Proc_SQL, fromDb, Nothing, Nothing, ex)
      Catch ex As Exception
        result.Finalise(Proc_SQL, fromDb, Nothing, ex, Nothing)
      Finally
        ' Clears the related caches even when the delete failed.
        CacheExpiry.ExpireDeleteRelatedCache()
        ' Close connection.
        cn?.CloseConn()
        cn.Dispose()
      End Try

      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

End Class
End Namespace
