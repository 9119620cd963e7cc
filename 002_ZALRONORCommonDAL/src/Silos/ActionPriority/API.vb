' Serves the ActionPriority lookup table from an in-memory cache and calls the
' usp_GetActionPriority stored procedure only when no live entry exists. Get first purges expired
' entries from the shared CacheItemList, then takes the entry that expires last. On a miss it
' builds a new CacheItem, loads the procedure's rows into a DataTable, caps them at MaxRows and
' adds the item to the list. SQL and other errors are caught and passed to the item's Finalise.
' Optional RENNONOR callbacks are invoked around the work, and the indexer reports whether one
' cached entry has a given ID.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.ActionPriority
  Public Class API

#Region " Constructor & Enums "

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Data Access Methods"

    Public Function [Get]() As CacheItem
      Dim item As New CacheItem
      Dim UserNameForAudit As String = Nothing
      ' Recorded on every call, cache hit or miss.
      Common.Helpers.RENNONOR.LastActivityDateTime = Now

      Try

        'precheck - are there any expired records we can remove ?
        Dim ExpiredItems = From itm In Me.CacheItemList Where DateTime.Compare(itm.ExpiryDateTime, Now) <= 0
        ' The purge pass runs only when at least one entry has an expiry at or before now.
        If ExpiredItems.Any() Then
          ' The loop bound is read once, so each entry present at the start is taken once. The
          ' default BlockingCollection backing is a FIFO queue, so entries put back go to the end
          ' and are not taken again in this pass. A failed TryTake, such as another thread
          ' emptying the list, ends the pass early.
          For i = 1 To CacheItemList.Count
            Dim takenItm As CacheItem = Nothing
            If Not CacheItemList.TryTake(takenItm) Then Exit For
            ' Live entries are put back; expired ones are dropped simply by not re-adding them.
            If DateTime.Compare(takenItm.ExpiryDateTime, Now) > 0 Then CacheItemList.Add(takenItm)
          Next
        End If

        'find latest version in cache
        Dim FindVersion = From itm In Me.CacheItemList Order By itm.ExpiryDateTime Descending
        ' Only the first element of the descending order is used. If the list is empty, item stays
        ' the new, unfilled instance.
        For Each itemVersion In FindVersion
          item = itemVersion
          Exit For
        Next

        'no data cached - we need to fetch
        If item.MasterData Is Nothing Then

          ' The current tick count becomes the ID that CacheExists later looks up.
          item.CacheItemID = Now.Ticks
          item.ProcName = "usp_GetActionPriority"
          item.RootName = "ActionPriority"
          item.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
          ' The timeout, the cache lifetime and the row cap all come from per-procedure data-layer
          ' settings.
          item.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetActionPriority)
          item.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetActionPriority)
          item.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetActionPriority)

          Dim conn As New Connection
          Dim comm As SqlClient.SqlCommand
          Dim adapt As New SqlClient.SqlDataAdapter
          Dim table As New DataTable
          Dim dbCallTicks = Now.Ticks

          ' SQLParameters builds a new list on each read, so Parameters and the collection added
          ' to the command are separate lists with the same contents.
          item.Parameters = item.SQLParameters

          Try
            ' The hourglass is shown only on a miss, but the outer Finally hides it on every path.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

            comm.Parameters.AddRange(item.SQLParameters.ToArray)
            adapt.SelectCommand = comm

            table.BeginLoadData()
            adapt.Fill(table)
            table.EndLoadData()

            'MaxRows check
            If table.Rows.Count > item.MaxRows Then
              ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and the
              ' table keeps only the first 500 rows.
              item.IsMaxRows = True
              table = table.AsEnumerable.Take(item.MaxRows).CopyToDataTable()
            End If

            item.MasterData = table
            ' MasterData is set before the item is cached, so a cached entry always has a table,
            ' which the miss test above relies on.
            Me.CacheItemList.Add(item)

            'log and handle error condition
            item.Finalise(UserNameForAudit, dbCallTicks, Nothing, Nothing, Nothing)

          Catch ex As SqlClient.SqlException
            'log and handle error condition
            item.Finalise(UserNameForAudit, dbCallTicks, Nothing, Nothing, ex)

          Catch ex As Exception
            'log and handle error condition
            item.Finalise(UserNameForAudit, dbCallTicks, Nothing, ex, Nothing)

          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapt.Dispose()

          End Try

          ' Success is read after Finalise has run; a failed fetch returns here without the
          ' max-rows callback.
          If Not item.Success Then
            Return item
          End If

        End If

        ' Runs for cached and fresh items alike, so a truncated cached result raises the callback
        ' on every call.
        If item.IsMaxRows Then
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
        End If

        Return item

      Finally

        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

#Region "Access Source Cache Information"

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ActionPriority"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached entry has the ID; no match or duplicates both give
        ' False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

  End Class

End Namespace
