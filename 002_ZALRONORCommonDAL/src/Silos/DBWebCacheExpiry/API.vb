' Reads the cache-expiry data through a stored procedure and keeps the result in an in-memory list
' owned by each API instance. Get first rebuilds the list without expired entries, then returns
' the live entry with the latest expiry time. When no live entry exists, it queries the database,
' trims the result to the configured row limit, adds it to the list and returns it. Failed queries
' are returned without being cached. The credentials field set in the constructor is also what the
' Save and Delete methods use to connect.
Namespace Silos.DBWebCacheExpiry

  Partial Public Class API

    ''' <summary>
    ''' Captured once in the constructor and reused for every connection opened by this instance's
    ''' Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region " Properties "
    ''' <summary>
    ''' Instance-level rather than Shared, so each API object has its own cache.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBWebCacheExpiry"
#End Region

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#Region " Methods "

    ''' <summary>
    ''' Always returns a CacheItem and never throws for database errors. The caller checks Success,
    ''' and IsMaxRows if needed.
    ''' </summary>
    Public Function [Get]() As CacheItem

      ' Create a cache item
      ' ..
      Dim cacheItem As New CacheItem

      ' Init DB Object
      ' ..
      Dim errmsg As String = Nothing

      ' Init RENNONOR
      ' ..
      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' Remove expired items
        '  ..
        For n = 1 To CacheItemList.Count
          Dim temp As CacheItem = Nothing
          If CacheItemList.TryTake(temp) AndAlso temp.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(temp)
        Next

        ' Get the most recently added item and return it to the caller
        ' ..
        For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
          cacheItem = item
          Exit For
        Next

        If cacheItem.MasterData Is Nothing Then

          ' Tick-based ID; this is the value CacheExists looks up.
          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.ProcName = "usp_System_GetDBWebCacheExpiry"
          cacheItem.RootName = "DBWebCacheExpiry"
          cacheItem.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
          cacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)
          cacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)
          cacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)

          Using conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand = Nothing
            Dim da As New SqlClient.SqlDataAdapter
            Dim dt As New DataTable
            Dim procStartTicks As Int64 = DateTime.Now.Ticks

            cacheItem.Parameters = cacheItem.SQLParameters

            Try

              Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
              conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
              cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
              cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
              da.SelectCommand = cmd

              dt.BeginLoadData()
              da.Fill(dt)
              dt.EndLoadData()

              Dim rowCount As Int32 = dt.Rows.Count

              ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
              ' only the first 500 rows are kept.
              If rowCount > cacheItem.MaxRows Then
                cacheItem.IsMaxRows = True
                dt = dt.AsEnumerable().Take(CInt(cacheItem.MaxRows)).CopyToDataTable
              End If

              cacheItem.MasterData = dt

              ' Added before Finalise, so a successful item is in the list when its timing and
              ' parameters are recorded.
              CacheItemList.Add(cacheItem)

              ' Record the parameters that were used, so that we can get them later via the ProcResult object
              ' Record how long the proc took, so that we can get it later via the ProcResult object
              ' ..
              cacheItem.Finalise(errmsg, procStartTicks)

            Catch sqlex As SqlClient.SqlException
              cacheItem.Finalise(errmsg, procStartTicks, , , sqlex)
            Catch ex As Exception
              cacheItem.Finalise(errmsg, procStartTicks, , ex)
            Finally
              If conn IsNot Nothing Then
                conn.CloseConn()
              End If
              da.Dispose()
            End Try

            ' A failed item is returned before the max-rows notice. Failed fetches are never added
            ' to the list, so the next call queries again.
            If cacheItem.Success = False Then
              Return cacheItem
            End If
          End Using
        End If

        ' If we were unable to retrieve all data because it exceeded the max rows, then notify the user
        ' if required.
        ' ..
        If cacheItem.IsMaxRows = True Then
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        ' Return the newly created item to the caller
        ' ..
        Return cacheItem

      Finally

        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    ''' <summary>
    ''' True only when exactly one cached item has the given ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

  End Class

End Namespace
