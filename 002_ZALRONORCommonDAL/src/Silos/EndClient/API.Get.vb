' Get serves EndClient rows from an in-memory cache when it can, and loads them from a stored
' procedure otherwise. Expired entries are evicted first, then the newest remaining entry that
' suits the requested IsActive is reused. If none does, the query runs, its rows are cut to
' MaxRows and the new item is cached. Either way, the item is passed through ApplyLinq with the
' same IsActive before it is returned.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient

Namespace Silos.EndClient


Partial Public Class API


  Public Function [Get](Optional IsActive As Boolean = Nothing) As CacheItem

    'Find any existing cacheitem
    Dim cacheItem As New CacheItem(IsActive)

    'Fields
    Dim cacheInfo As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      ' Count is read once, so each item is taken once and put back only if it has not expired;
      ' with three items of which one has expired, two remain.
      For n = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
      Next

      For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
        ' Truncated entries do not hold every row, so they are reused only for an exact IsActive
        ' match.
        If item.IsMaxRows Then
          If GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
            cacheItem = item
            Exit For
          End If
        Else
          ' A full entry is skipped only when it was cached with IsActive True and False is asked
          ' for; an entry cached with False is reused for either request.
          If item.IsActive AndAlso item.IsActive <> IsActive Then
            Continue For
          End If
          cacheItem = item
          Exit For
        End If
      Next

      'Execute query
      If cacheItem.MasterData Is Nothing Then

        'Param Setup
        cacheItem.CacheItemID = DateTime.Now.Ticks
        cacheItem.ProcName = "usp_GetEndClient"
        cacheItem.RootName = "EndClient"
        cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetEndClient)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetEndClient)
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetEndClient)

        Using dbConn As New ZALRONOR.Common.DAL.Framework.Connection
          Dim dbCmd As SqlClient.SqlCommand
          Dim dbAdp As New SqlClient.SqlDataAdapter
          Dim sqlResults As New DataTable

          Dim dbConnDuration As Long = DateTime.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters
          Try

            'Execute
            RENNONOR.ShowDALHourGlass?.Invoke()

            'Server Call
            dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

            dbCmd = New SqlClient.SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
            dbCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            dbAdp.SelectCommand = dbCmd

            sqlResults.BeginLoadData()
            dbAdp.Fill(sqlResults)
            sqlResults.EndLoadData()

            'check for maxrows
            Dim rowCount As Integer = sqlResults.Rows.Count
            ' With MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows is set,
            ' which limits later reuse to the same IsActive.
            If rowCount > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              sqlResults = sqlResults.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable()
            End If

            cacheItem.MasterData = sqlResults
            ' Only reached when the fill succeeded, so a failed load is never added to the cache.
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(cacheInfo, dbConnDuration)

          Catch ex As SqlClient.SqlException
            cacheItem.Finalise(cacheInfo, dbConnDuration, Nothing, Nothing, ex)
          Catch ex As Exception
            cacheItem.Finalise(cacheInfo, dbConnDuration, Nothing, ex, Nothing)
          Finally
            dbConn.CloseConn()
            dbAdp.Dispose()
          End Try
        End Using

        ' A failed load is returned as is, without going through ApplyLinq.
        If Not cacheItem.Success Then Return cacheItem
      End If

      'Filter as required
      If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
      ' Truncation is reported to the callback on cache hits as well as on fresh loads.
      Return cacheItem.ApplyLinq(IsActive)


    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
End Class
End Namespace
