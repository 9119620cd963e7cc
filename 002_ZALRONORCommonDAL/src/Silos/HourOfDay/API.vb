' Returns the hour-of-day table from an in-memory cache and runs the parameterless
' usp_System_GetHourOfDay only when no unexpired item remains. [Get] evicts expired items and
' takes the survivor with the latest expiry if there is one. Otherwise it loads the table, caps it
' at the configured row limit and caches it. There is no filtering step, so the caller gets the
' cached item itself, shared with later callers.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.HourOfDay
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "HourOfDay"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem

      Dim CI As New CacheItem
      Dim exception As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        Dim itemToTake As CacheItem
        ' Each item is taken once and put back only while unexpired, so only live items remain in
        ' CacheItemList.
        For i As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(itemToTake) Then
            If itemToTake.ExpiryDateTime > Date.Now Then
              CacheItemList.Add(itemToTake)
            End If
          End If
        Next

        ' With no parameters every cached item is equivalent, so the first in descending expiry
        ' order is used; an empty list leaves the new item, whose MasterData is Nothing, and that
        ' triggers a load.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          CI = cachedItem
          Exit For
        Next

        If CI.MasterData Is Nothing Then
          ' Nothing in data
          CI.CacheItemID = DateTime.Now.Ticks
          CI.ProcName = "usp_System_GetHourOfDay"
          CI.RootName = "HourOfDay"
          CI.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          CI.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetHourOfDay)
          CI.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetHourOfDay)
          CI.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetHourOfDay)
          Dim CN As New Connection
          Dim CMD As SqlClient.SqlCommand
          Dim DA As New SqlClient.SqlDataAdapter
          Dim DT As New DataTable
          Dim Timer As Long = DateTime.Now.Ticks
          CI.Parameters = CI.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            CN.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            CMD = New SqlClient.SqlCommand With
              {
                .Connection = CN.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = CI.QueryTimeout,
                .CommandText = CI.ProcName
              }
            CMD.Parameters.AddRange(CI.SQLParameters.ToArray)
            DA.SelectCommand = CMD
            DT.BeginLoadData()
            DA.Fill(DT)
            DT.EndLoadData()
            Dim rc As Integer = DT.Rows.Count
            ' No cap is applied when MaxRows has no value; with MaxRows 100 and 130 rows, the
            ' first 100 are kept and IsMaxRows is set.
            If rc > CI.MaxRows Then
              CI.IsMaxRows = True
              DT = DT.AsEnumerable.Take(CI.MaxRows.Value).CopyToDataTable
            End If
            CI.MasterData = DT
            CacheItemList.Add(CI)
            CI.Finalise(exception, Timer)
          Catch sqlExp As SqlClient.SqlException
            CI.Finalise(exception, Timer, , , sqlExp)
          Catch exp As Exception
            CI.Finalise(exception, Timer, , exp)
          Finally
            If CN IsNot Nothing Then
              CN.CloseConn()
            End If
            CN.Dispose()
            DA.Dispose()
          End Try
          ' A failed load returns at once and skips the row-limit callback.
          If CI.Success = False Then
            Return CI
          End If
        End If

        ' This also fires on a cache hit, because IsMaxRows stays set on the cached item.
        If CI.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(CI)
        End If

        Return CI

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
