' Reads, saves and deletes job items through stored procedures, and keeps read results in an
' in-memory cache held by each API instance. Get first drops expired entries, then reuses the
' latest-expiring entry whose JobID matches exactly. Only on a miss does it open a connection, run
' usp_GetJobItem, trim the rows to the configured maximum and cache the entry. Save and Delete run
' their procedure, record the outcome in a ProcResult, and trigger related cache expiry whether
' the procedure succeeded or failed. Get, Save and Delete each stamp the last activity time and
' bracket database work with the show and hide hourglass callbacks.
Imports System.Collections.Concurrent

Namespace Silos.JobItem

  Public Class API

    ''' <summary>
    ''' Supplies server, database and login for a new connection opened on each database call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by every Get on this instance; being a thread-safe collection, entries can be taken
    ''' and re-added during the expiry sweep.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobItem"

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional JobID As Integer? = Nothing) As CacheItem

      Dim ci As New CacheItem(JobID)
      Dim errorNo As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        'find and remove any expired items from the bc
        For n = 1 To CacheItemList.Count
          ' The loop runs once per item counted at the start. The default backing store is a FIFO
          ' queue, so each pass takes the oldest item and re-adds live ones at the back, which
          ' visits each item once. An item whose ExpiryDateTime is at or before now is not
          ' re-added and so is dropped.
          Dim removedItem As CacheItem = Nothing
          If CacheItemList.TryTake(removedItem) AndAlso removedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(removedItem)
        Next

        'find best match in the cache
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' With the descending ExpiryDateTime order, the first exact JobID match is the freshest
          ' entry; both branches choose the same way, so a truncated entry is reused like a full
          ' one.
          If cachedItem.IsMaxRows Then
            If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then
              ci = cachedItem
              Exit For
            End If
          Else
            If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then
              ci = cachedItem
              Exit For
            End If
          End If
        Next


        ' Entries are added to the list only after MasterData is set, so Nothing here means no
        ' match was found and ci is still the new item.
        If ci.MasterData Is Nothing Then

          ' This tick count is the ID that CacheExists looks up.
          ci.CacheItemID = DateTime.Now.Ticks
          ci.ProcName = "usp_GetJobItem"
          ci.RootName = "JobItem"
          ci.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
          ' Timeout, expiry minutes and row limit are each read per procedure from the data-layer
          ' settings.
          ci.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobItem)
          ci.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobItem)
          ci.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobItem)

          Dim conn As New DAL.Framework.Connection
          Dim command As SqlClient.SqlCommand
          Dim masterDA As New SqlClient.SqlDataAdapter
          Dim masterDT As New DataTable

          'record the start time
          Dim ticksStart As Long = DateTime.Now.Ticks

          'SQL parameters
          ci.Parameters = ci.SQLParameters

          Try

            'turn on hourglass
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            'open the connection
            conn.OpenConn(_appDbCredentials.Server,
                          _appDbCredentials.Database,
                          _appDbCredentials.UserName,
                          _appDbCredentials.Password)

            'get master data
            command = New SqlClient.SqlCommand() With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = ci.QueryTimeout,
              .CommandText = ci.ProcName
              }
            ' SQLParameters builds new parameter objects on every read, so the command gets
            ' different instances from those stored in ci.Parameters; an SqlParameter already held
            ' by one collection cannot be added to another.
            command.Parameters.AddRange(ci.SQLParameters.ToArray)

            'load results
            masterDA.SelectCommand = command
            ' Suspends notifications, index upkeep and constraint checks while Fill loads, and
            ' EndLoadData restores them.
            masterDT.BeginLoadData()
            masterDA.Fill(masterDT)
            masterDT.EndLoadData()

            'are there more rows than the max setting?
            If masterDT.Rows.Count > ci.MaxRows Then
              ' For example, with MaxRows 500 and 730 rows returned, IsMaxRows becomes True and
              ' only the first 500 rows are kept. A MaxRows of 0 leaves Take empty, and
              ' CopyToDataTable throws on an empty sequence, which lands in the general Catch.
              ci.IsMaxRows = True

              'take only the top up to the max rows setting
              masterDT = masterDT.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
            End If
            ' Set before the entry is cached, so a failed Fill leaves nothing in the list.
            ci.MasterData = masterDT

            'add to cache list
            CacheItemList.Add(ci)

            'finalise
            ci.Finalise(errorNo, ticksStart, Nothing, Nothing, Nothing)

          Catch sex As SqlClient.SqlException
            'save all the sql exceptions
            ci.Finalise(errorNo, ticksStart, Nothing, Nothing, sex)
          Catch ex As Exception
            'save all the exceptions
            ci.Finalise(errorNo, ticksStart, Nothing, ex, Nothing)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            masterDA.Dispose()
          End Try

          ' A failed load returns here uncached and skips the max-rows handler; the outer Finally
          ' still hides the hourglass.
          If Not ci.Success Then Return ci

        End If

        'if this is a max rows object then call the max rows handler
        If ci.IsMaxRows Then
          ' Runs for cache hits as well as fresh loads, so every Get that returns a truncated
          ' result raises the handler again.
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
        End If

        Return ci

      Finally

        'turn off hourglass and refresh the UI
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function
    ''' <summary>
    ''' Default indexer. It is True only when exactly one cached entry has this CacheItemID, so two
    ''' entries created in the same tick report False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Exceptions raised while building parameters or the ProcResult reach the caller, because this
    ''' outer Try has only a Finally; failures inside the inner Try are recorded in the returned
    ''' ProcResult instead.
    ''' </summary>
    Public Function Save(ItemTypeID As Integer?, JobID As Integer?, JobItemID As Integer?, Notes As String) As DAL.Framework.ProcResult
      Dim p As New List(Of SqlClient.SqlParameter)
      Dim errorNo As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        p.Add(Helpers.ParameterHelper.CreateParameter("ItemTypeID", SqlDbType.Int, ParameterDirection.Input, ItemTypeID))
        p.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        ' InputOutput, so the procedure's resulting ID can be read back after execution.
        p.Add(Helpers.ParameterHelper.CreateParameter("JobItemID", SqlDbType.Int, ParameterDirection.InputOutput, JobItemID))
        p.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))

        Dim pr As New DAL.Framework.ProcResult() With {
          .ProcName = "usp_SaveJobItem",
          .RootName = "JobItem",
          .Parameters = p,
          .ProcType = DAL.Constants.Enums.ProcType.SAVE,
          .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
        }

        'turn on hourglass
        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New DAL.Framework.Connection
        Dim command As SqlClient.SqlCommand
        Dim ticksStart As Long = DateTime.Now.Ticks

        Try

          'open the connection
          conn.OpenConn(_appDbCredentials.Server,
                      _appDbCredentials.Database,
                      _appDbCredentials.UserName,
                      _appDbCredentials.Password)

          'set up command
          command = New SqlClient.SqlCommand() With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveJobItem),
          .CommandText = pr.ProcName
        }
          command.Parameters.AddRange(p.ToArray)

          'run
          command.ExecuteNonQuery()

          'set the output parameters
          If command.Parameters("@JobItemID").Value Is DBNull.Value Then
            ' A missing ID counts as a failure; the general Catch records it in pr, so the caller
            ' sees it through the result rather than as an exception.
            Throw New Exception("No value was returned for JobItemID")
          Else
            pr.ReturnValue = command.Parameters("@JobItemID").Value
          End If

          'finalise
          pr.Finalise(errorNo, ticksStart, Nothing, Nothing, Nothing)
        Catch sex As SqlClient.SqlException
          'save all the sql exceptions
          pr.Finalise(errorNo, ticksStart, Nothing, Nothing, sex)
        Catch ex As Exception
          'save all the exceptions
          pr.Finalise(errorNo, ticksStart, Nothing, ex, Nothing)
        Finally
          'expire cache
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return pr

      Finally

        'turn off hourglass and refresh the UI
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function
    ''' <summary>
    ''' Follows the same pattern as Save, with one input parameter, no returned value and
    ''' delete-related expiry in its Finally.
    ''' </summary>
    Public Function Delete(JobItemID As Integer?) As DAL.Framework.ProcResult
      Dim p As New List(Of SqlClient.SqlParameter)
      Dim errorNo As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        p.Add(Helpers.ParameterHelper.CreateParameter("JobItemID", SqlDbType.Int, ParameterDirection.Input, JobItemID))

        Dim pr As New DAL.Framework.ProcResult() With {
          .ProcName = "usp_DeleteJobItem",
          .RootName = "JobItem",
          .Parameters = p,
          .ProcType = DAL.Constants.Enums.ProcType.DELETE,
          .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
        }

        'turn on hourglass
        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New DAL.Framework.Connection
        Dim command As SqlClient.SqlCommand
        Dim ticksStart As Long = DateTime.Now.Ticks

        Try

          'open the connection
          conn.OpenConn(_appDbCredentials.Server,
                      _appDbCredentials.Database,
                      _appDbCredentials.UserName,
                      _appDbCredentials.Password)

          'set up command
          command = New SqlClient.SqlCommand() With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteJobItem),
          .CommandText = pr.ProcName
        }
          command.Parameters.AddRange(p.ToArray)

          'run
          command.ExecuteNonQuery()

          'finalise
          pr.Finalise(errorNo, ticksStart, Nothing, Nothing, Nothing)
        Catch sex As SqlClient.SqlException
          'save all the sql exceptions
          pr.Finalise(errorNo, ticksStart, Nothing, Nothing, sex)
        Catch ex As Exception
          'save all the exceptions
          pr.Finalise(errorNo, ticksStart, Nothing, ex, Nothing)
        Finally
          'expire cache
          CacheExpiry.ExpireDeleteRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return pr

      Finally

        'turn off hourglass and refresh the UI
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class

End Namespace
