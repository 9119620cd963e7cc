' Reads a small lookup result through an in-memory cache. Get first drops expired items from
' CacheItemList, then returns the cached item with the latest expiry. If nothing is cached, it
' runs usp_System_GetRemoteServerType, caps the rows at MaxRows and adds the item to the cache.
' Failures come back through the returned item rather than as exceptions. A capped result, whether
' cached or fresh, is passed to HandleDALIsMaxRows.
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.RemoteServerType

Public Class API

  ''' <param name="appDbCredentials">The IAppDALProcessor will instantiate this with the stored LogDBCredentials.</param>
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get]() As CacheItem
    Dim result As New CacheItem
    Dim err As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      'first expire any outdated items in the cache
      For n = 1 To CacheItemList.Count
        Dim infoItem As CacheItem = Nothing
        If CacheItemList.TryTake(infoItem) AndAlso infoItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(infoItem)
      Next

      ' Newest expiry wins; on an empty cache the loop never runs and result keeps MasterData
      ' Nothing, which triggers the query below.
      For Each infoItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        result = infoItem
        Exit For
      Next

      If (result.MasterData Is Nothing) Then

        With result
          ' Ticks serve as the id used by CacheExists; two items made in the same tick would share
          ' an id, and CacheExists would then return False for it.
          .CacheItemID = DateTime.Now.Ticks
          .ProcName = "usp_System_GetRemoteServerType"
          .RootName = "RemoteServerType"
          .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
          .QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)
          .CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)
          .MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)
        End With

        Dim connection As New Connection
        Dim cmd As SqlClient.SqlCommand
        Dim sda As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim msStart As Long = DateTime.Now.Ticks
        ' This silo's SQLParameters builds an empty list, so the procedure is called with no
        ' parameters.
        result.Parameters = result.SQLParameters

        Try

          ' Shown only when the database is queried, while the outer Finally hides it on every
          ' call, cache hits included.
          Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

          'open the connection
          connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          cmd = New SqlClient.SqlCommand
          With cmd
            .Connection = connection.Conn
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandTimeout = result.QueryTimeout
            .CommandText = result.ProcName
            .Parameters.AddRange(result.SQLParameters.ToArray)
          End With

          sda.SelectCommand = cmd

          dt.BeginLoadData()
          sda.Fill(dt)
          dt.EndLoadData()

          Dim rowCount = dt.Rows.Count

          ' With MaxRows Nothing the comparison yields Nothing, which counts as False. With 120
          ' rows and MaxRows 100, IsMaxRows is set and the first 100 rows are kept.
          If rowCount > result.MaxRows Then
            result.IsMaxRows = True
            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
          End If

          result.MasterData = dt
          ' CacheItem is a class, so the cached entry and the returned result are the same object,
          ' finalised on the next line.
          CacheItemList.Add(result)

          result.Finalise(err, msStart)

        Catch ex As SqlClient.SqlException

          result.Finalise(err, msStart, , , ex)

        Catch ex As Exception

          result.Finalise(err, msStart, , ex)

        Finally
          connection?.CloseConn()
          connection.Dispose()
          sda.Dispose()
        End Try

        ' A failed Fill never reaches the Add, so it is not cached; it is returned here and skips
        ' the max-rows handler.
        If Not result.Success Then
          Return result
        End If
      End If

      If result.IsMaxRows Then
        Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
      End If

      Return result

    Finally
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "RemoteServerType"

  Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only for exactly one match.
      Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

End Class

End Namespace
