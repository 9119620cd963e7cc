' Serves the day-of-week rows from an in-memory cache and runs the usp_System_GetDayOfWeek stored
' procedure only on a miss. Get clears expired items from the shared collection and picks the one
' with the latest expiry. If there is none, it loads a DataTable with the constructor's
' credentials, caps it at MaxRows, stores it and records the outcome through Finalise. CacheExists
' checks that collection by ID.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.DayOfWeek
Public Class API
   Private ReadOnly _appDbCredentials As AppDBCredentials

   Public Sub New(appDbCredentials As AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "DayOfWeek"
      _appDbCredentials = appDbCredentials

   End Sub

   ''' <summary>
   ''' Written by Get and read by CacheExists.
   ''' </summary>
   Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
   Friend Property CacheName As String

   '''' <summary>
   '''' This sub "returns" the cache
   '''' </summary>
   Public Function [Get]() As CacheItem

      Dim returnedCacheItem As New CacheItem
      Dim errorMsg As String = Nothing

      ' Updated at the start of every call, hit or miss.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

         'Remove all the expired cache items
         For n = 1 To CacheItemList.Count
            Dim item As CacheItem = Nothing
            ' Takes each item present at the start once and re-adds the unexpired ones. AndAlso
            ' stops before ExpiryDateTime is read when the take fails, so a failed take only skips
            ' that pass instead of ending the loop.
            If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
         Next

         'try to retrieve the latest (they should all be the same!)
         For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
            ' Latest expiry wins. If the collection is empty, the new item stays and forces the
            ' load.
            returnedCacheItem = item
            Exit For
         Next

         'Do we need to retrieve the data from the database?
         If returnedCacheItem.MasterData Is Nothing Then

            'Populate the *current* cache item with initial values
            returnedCacheItem.CacheItemID = System.DateTime.Now.Ticks
            returnedCacheItem.ProcName = "usp_System_GetDayOfWeek"
            returnedCacheItem.RootName = "DayOfWeek"
            returnedCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            returnedCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDayOfWeek)
            returnedCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDayOfWeek)
            returnedCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDayOfWeek)

            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim da As New SqlDataAdapter
            Dim dt As New DataTable
            Dim startTicks As Long = DateTime.Now.Ticks

            ' A new empty list, separate from the one the command receives below.
            returnedCacheItem.Parameters = returnedCacheItem.SQLParameters

            Try

               '******************************
               'Connect to the database
               '******************************

               RENNONOR.ShowDALHourGlass?.Invoke()
               conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

               cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = returnedCacheItem.QueryTimeout, .CommandText = returnedCacheItem.ProcName}
               cmd.Parameters.AddRange(returnedCacheItem.SQLParameters.ToArray)
               da.SelectCommand = cmd

               dt.BeginLoadData()

               da.Fill(dt)

               dt.EndLoadData()

               'This code handles if and when a table has more rows than expected..
               'It trims the extra rows off (via MaxRows property) - see usp_system_GetDatabaseTableSize
               'and tweak the MaxRows property
               Dim originalRowCount As Integer = dt.Rows.Count
               ' If MaxRows has no value, the comparison yields Nothing and If treats it as False.
               ' Example: 30 rows against MaxRows 7 keeps 7 and sets IsMaxRows.
               If originalRowCount > returnedCacheItem.MaxRows Then
                  returnedCacheItem.IsMaxRows = True
                  dt = dt.AsEnumerable.Take(returnedCacheItem.MaxRows.Value).CopyToDataTable
               End If

               returnedCacheItem.MasterData = dt

               ' Cached only after MasterData is set, so later calls skip the query.
               CacheItemList.Add(returnedCacheItem)

               '******************************
               'Handle errors and prepare log
               '******************************
               returnedCacheItem.Finalise(errorMsg, startTicks, Nothing, Nothing, Nothing)

            Catch ex As SqlException
               ' SQL errors and other errors fill different Finalise arguments.
               returnedCacheItem.Finalise(errorMsg, startTicks, Nothing, Nothing, ex)
            Catch ex As Exception
               returnedCacheItem.Finalise(errorMsg, startTicks, Nothing, ex, Nothing)
            Finally
               'We're done with the connection 
               If conn IsNot Nothing Then conn.CloseConn()
               conn.Dispose()
               da.Dispose()
            End Try

            ' On failure, returns early without calling the max-rows handler.
            If Not returnedCacheItem.Success Then
               Return returnedCacheItem
            End If
         End If

         If returnedCacheItem.IsMaxRows Then
            ' Also fires for cached items that were trimmed when loaded.
            RENNONOR.HandleDALIsMaxRows?.Invoke(returnedCacheItem)
         End If


         'Finally, return the cache!
         Return returnedCacheItem

      Finally
         ' Always hides the hourglass, even on cache hits.
         RENNONOR.HideDALHourGlass?.Invoke()
      End Try

   End Function

   Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
         ' Needs exactly one match on the tick-based ID.
         Dim cnt = CacheItemList.Where(Function(item) item.CacheItemID = id).Count()
         Return cnt = 1
      End Get
   End Property


End Class
End Namespace
