' Returns event-status rows from an in-memory cache and queries usp_System_GetEventStatus only
' when no cached result can answer the request. [Get] first evicts expired items, then scans the
' rest, latest expiry first, for one whose rows cover the requested EventStatusID and
' IsNotAllPending. On a miss it loads the table, caps it at the configured row limit and adds it
' to CacheItemList. A successful hit or load goes through ApplyLinq, so the caller receives a new,
' filtered item rather than the cached one.
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.EventStatus
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EventStatus"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional EventStatusID As Integer? = Nothing,
                          Optional IsNotAllPending As Boolean = Nothing) As CacheItem

      Dim CI As New CacheItem(EventStatusID, IsNotAllPending)
      Dim exception As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        Dim itemToTake As CacheItem
        ' Takes each item and re-adds it only while unexpired; with the collection's default queue
        ' ordering, a re-added item goes to the back, so Count passes visit each item once when
        ' nothing else changes the list.
        For i As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(itemToTake) AndAlso itemToTake.ExpiryDateTime > Date.Now Then
            CacheItemList.Add(itemToTake)
          End If
        Next

        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A capped item holds only the first MaxRows rows, so it can serve only the exact
          ' parameters it was fetched with.
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.EventStatusID, EventStatusID) AndAlso
               GeneralHelpers.ExactMatch(cachedItem.IsNotAllPending, IsNotAllPending) Then
              CI = cachedItem
              Exit For
            End If
          Else
            ' Partial refinement options
            If cachedItem.EventStatusID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.EventStatusID, EventStatusID) Then
              Continue For
            End If
            ' An item fetched with IsNotAllPending True lacks the other rows, so it cannot serve a
            ' False request, whereas one fetched with False serves either.
            If cachedItem.IsNotAllPending AndAlso Not cachedItem.IsNotAllPending = IsNotAllPending Then
              Continue For
            End If

            CI = cachedItem
            Exit For
          End If
        Next

        If CI.MasterData Is Nothing Then
          ' Nothing in data
          CI.CacheItemID = DateTime.Now.Ticks
          CI.ProcName = "usp_System_GetEventStatus"
          CI.RootName = "EventStatus"
          CI.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          CI.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetEventStatus)
          CI.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetEventStatus)
          CI.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetEventStatus)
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
            ' MaxRows is nullable, and with no value the comparison gives Nothing, so no cap is
            ' applied; with MaxRows 500 and 620 rows, the first 500 are kept and IsMaxRows is set.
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
          ' A failed load returns the item as it is, with no filtering and no row-limit callback.
          If CI.Success = False Then
            Return CI
          End If
        End If

        ' This also fires on a cache hit, because IsMaxRows stays set on the cached item.
        If CI.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(CI)
        End If

        Return CI.ApplyLinq(EventStatusID, IsNotAllPending)

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
