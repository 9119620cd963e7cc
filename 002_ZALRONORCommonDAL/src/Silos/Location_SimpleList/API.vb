' Caches the simple location list in memory and calls the stored procedure only when no suitable
' entry exists. Each Get removes expired entries, then scans the rest from the newest expiry for
' one whose IsActive flag fits the request. On a miss it loads settings from RENNONOR.DataLayer,
' fills a DataTable, trims it to MaxRows, stores it in CacheItemList and records the result
' through Finalise. Successful calls return a fresh item from CacheItem.ApplyLinq rather than the
' stored entry. The list lives on the API instance and is shared by all its callers.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.Location_SimpleList
  Public Class API

    ''' <summary>
    ''' Credentials used to open the connection whenever the cache misses.
    ''' </summary>
    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' BlockingCollection allows concurrent Get calls to take and re-add entries.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Location_SimpleList"

    Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Gives True only for exactly one matching ID; zero or several matches give False. IDs are
    ''' tick counts set at load time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' A missing IsActive defaults to False, which means no row filter in ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = Nothing) As ZALRONOR.Common.DAL.Silos.Location_SimpleList.CacheItem
      Dim cachedItem As ZALRONOR.Common.DAL.Silos.Location_SimpleList.CacheItem = New ZALRONOR.Common.DAL.Silos.Location_SimpleList.CacheItem(IsActive)
      Dim executeID As String = Nothing
      ' Updated on every call, hit or miss.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        'remove any expired cache items
        Dim takenItem As CacheItem = Nothing
        ' Count is evaluated once, so each entry present at the start is taken once. Only entries
        ' whose ExpiryDateTime is still ahead are added back.
        For takeIndex As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then
            CacheItemList.Add(takenItem)
          End If
        Next

        'return a valid cache item if available top down
        For Each cacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' The newest expiry is checked first. Truncated entries are missing rows, so they are
          ' reused only when GeneralHelpers.ExactMatch accepts the stored and requested flags.
          If cacheItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cacheItem.IsActive, IsActive) Then
              cachedItem = cacheItem
              Exit For
            End If
          Else
            ' An entry loaded with False can serve a True request, since ApplyLinq filters it
            ' afterwards. An entry loaded with True is passed over when False is requested.
            If cacheItem.IsActive AndAlso Not cacheItem.IsActive = IsActive Then
              Continue For
            Else
              cachedItem = cacheItem
              Exit For
            End If
          End If
        Next

        ' Every stored entry gets MasterData before Add, so Nothing here signals a miss.
        If cachedItem.MasterData Is Nothing Then

          ' The ID checked by CacheExists comes from the current tick count.
          cachedItem.CacheItemID = DateTime.Now.Ticks
          cachedItem.ProcName = "usp_GetLocation_SimpleList"
          cachedItem.RootName = "Location_SimpleList"

          ' Per-procedure settings are fetched by the DBProcData value for this procedure.
          cachedItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation_SimpleList)
          cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation_SimpleList)
          cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation_SimpleList)

          Dim tmpConn As Connection = New Connection
          Dim tmpCmd As SqlCommand
          Dim tmpAdp As New SqlDataAdapter
          Dim tmpDataTable As New DataTable
          ' Passed to Finalise together with the outcome.
          Dim SQLStartTicks As Long = DateTime.Now.Ticks
          ' Parameters keeps a record of what was sent, and the command gets its own list from a
          ' second SQLParameters read.
          cachedItem.Parameters = cachedItem.SQLParameters

          Try
            'execute the proc
            RENNONOR.ShowDALHourGlass?.Invoke()

            tmpConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

            tmpCmd = New SqlCommand With {
              .Connection = tmpConn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cachedItem.QueryTimeout,
              .CommandText = cachedItem.ProcName
            }
            tmpCmd.Parameters.AddRange(cachedItem.SQLParameters.ToArray)
            tmpAdp.SelectCommand = tmpCmd
            ' Loading inside BeginLoadData and EndLoadData suspends notifications and constraint
            ' checks during Fill.
            tmpDataTable.BeginLoadData()
            tmpAdp.Fill(tmpDataTable)
            tmpDataTable.EndLoadData()

            'truncate rows if required, table tmpDataTable is the Master dataset
            Dim returnedRows As Integer = tmpDataTable.Rows.Count
            ' Example: 600 rows with MaxRows 500 keeps the first 500 and flags IsMaxRows, which
            ' limits how this entry can be reused.
            If (returnedRows > cachedItem.MaxRows) Then
              cachedItem.IsMaxRows = True
              tmpDataTable = tmpDataTable.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
            End If

            'persist the new cache item
            cachedItem.MasterData = tmpDataTable
            ' The capped table is cached before Finalise is called.
            CacheItemList.Add(cachedItem)
            cachedItem.Finalise(executeID, SQLStartTicks)

          Catch ex As SqlException
            ' The two exception kinds go to different Finalise arguments. Nothing is rethrown, and
            ' the result is read back through Success.
            cachedItem.Finalise(executeID, SQLStartTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            cachedItem.Finalise(executeID, SQLStartTicks, Nothing, ex)
          Finally
            ' Cleanup happens on success and on failure.
            tmpConn?.CloseConn()
            tmpConn.Dispose()
            tmpAdp.Dispose()
          End Try

          ' A failed load returns the bare item without filtering or the max-rows hook.
          If Not cachedItem.Success Then Return cachedItem

        End If

        'event hook if user wishes to use for custom notifications
        If cachedItem.IsMaxRows Then
          ' Fires for truncated entries whether newly loaded or taken from the cache.
          RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)
        End If

        ' The returned item owns a separate table, so the cached data cannot be modified through
        ' it.
        Return cachedItem.ApplyLinq(IsActive)

      Finally
        ' Always invoked, even on a cache hit where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
