' Serves timesheet rows to callers through an in-memory cache and writes timesheet changes through
' stored procedures. Get first drops expired entries, then looks for a cached result that covers
' the requested filters. Only on a miss does it run usp_GetTimesheet, cap the rows and cache the
' table, and it narrows a successful result with ApplyLinq before returning it. Save and Delete
' each run their own procedure on a fresh connection and then, whatever the outcome, call
' CacheExpiry to empty the timesheet and job cost caches held by RENNONOR.DataLayer. Every public
' call stamps LastActivityDateTime first and hides the hourglass on exit.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers

Namespace Silos.Timesheet

  Public Class API
    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Entries are added only after a successful fill, removed by the purge in Get once expired,
    ''' and emptied wholesale by CacheExpiry.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Timesheet"

    Public ReadOnly Property CacheExists(id As Int64) As Boolean
      Get
        ' True only when exactly one entry has this id. Ids come from DateTime.Now.Ticks at fetch
        ' time, so two fetches in the same tick would give two entries and make this False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal DateFrom As System.Nullable(Of System.DateTime) = Nothing, Optional ByVal DateTo As System.Nullable(Of System.DateTime) = Nothing, Optional ByVal ClientID As System.Nullable(Of Integer) = Nothing, Optional ByVal ItemTypeID As System.Nullable(Of Integer) = Nothing, Optional ByVal JobID As System.Nullable(Of Integer) = Nothing, Optional ByVal TeamMemberUID As System.Nullable(Of Integer) = Nothing) As CacheItem

      ' Starts as the request's own key. It is replaced by a cached entry on a hit, or otherwise
      ' filled from the database below.
      Dim thisItem As New CacheItem(DateFrom, DateTo, ClientID, ItemTypeID, JobID, TeamMemberUID)

      Dim msg As String = Nothing

      RENNONOR.LastActivityDateTime = System.DateTime.Now

      Try

        'Purge Cache
        For n = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' Count is read once when the loop starts, so each entry present then is taken once.
          ' Unexpired entries go back on the end of the default queue and expired ones are
          ' dropped. Example: three entries with one expired leaves two.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
        Next

        ' Latest expiry first, so the most recently fetched matching entry wins.
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

          ' A truncated entry may lack rows that a narrower filter would need, so it is reused
          ' only for a request identical on all six filters.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.ItemTypeID, ItemTypeID) AndAlso GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
              thisItem = item
              Exit For
            End If
          Else
            ' For an untruncated entry both dates must match exactly. Each of the other four
            ' filters only has to match when the cached entry was fetched with that filter set.
            ' Example: an entry fetched with no ClientID serves a request for ClientID 5, because
            ' ApplyLinq narrows it later, while an entry fetched for ClientID 5 serves only
            ' requests that ExactMatch 5.
            If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then
              If GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
                If item.ClientID.HasValue Then
                  If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                    Continue For
                  End If
                End If
                If item.ItemTypeID.HasValue Then
                  If Not GeneralHelpers.ExactMatch(item.ItemTypeID, ItemTypeID) Then
                    Continue For
                  End If
                End If
                If item.JobID.HasValue Then
                  If Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                    Continue For
                  End If
                End If
                If item.TeamMemberUID.HasValue Then
                  If Not GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                    Continue For
                  End If
                End If
                thisItem = item
                Exit For
              End If
            End If
          End If

        Next

        'If not in cache then retrieve data from the db
        If thisItem.MasterData Is Nothing Then

          ' Entries enter the list only with MasterData set, so reaching here means no cached
          ' entry was found.
          With thisItem

            ' The ticks at fetch time become the id that CacheExists checks.
            .CacheItemID = System.DateTime.Now.Ticks
            .ProcName = "usp_GetTimesheet"
            .RootName = "Timesheet"

            .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

            ' Timeout, expiry and row cap are each looked up for this procedure from the data
            ' layer.
            .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTimesheet)
            .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTimesheet)
            .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTimesheet)

            ' A new connection is opened for each fetch from the credentials given to the
            ' constructor, and it is closed in the Finally below.
            Dim conn As New Connection

            Dim sqlCmd As SqlCommand
            Dim sqlDa As New SqlDataAdapter
            Dim itemDataTable As New DataTable
            Dim startTime As System.Int64 = System.DateTime.Now.Ticks

            .Parameters = .SQLParameters

            Try

              RENNONOR.ShowDALHourGlass?.Invoke()

              conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

              sqlCmd = New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = thisItem.QueryTimeout,
                .CommandText = thisItem.ProcName
              }
              sqlCmd.Parameters.AddRange(.SQLParameters.ToArray)
              sqlDa.SelectCommand = sqlCmd

              itemDataTable.BeginLoadData()
              sqlDa.Fill(itemDataTable)
              itemDataTable.EndLoadData()

              Dim dbRowCount As Integer = itemDataTable.Rows.Count
              ' Rows beyond MaxRows are dropped and the item is flagged, which limits later cache
              ' reuse to exact matches. Example: with MaxRows 1000 and 1500 rows returned, the
              ' first 1000 are kept.
              If dbRowCount > .MaxRows Then
                .IsMaxRows = True
                itemDataTable = (From item In itemDataTable Take .MaxRows).CopyToDataTable
              End If

              .MasterData = itemDataTable
              ' Added before Finalise, and only on this path, so an exception during the fill
              ' leaves nothing cached.
              CacheItemList.Add(thisItem)

              .Finalise(msg, startTime)

            Catch sqlex As SqlException
              ' SQL errors go in the fifth argument of Finalise and other exceptions in the
              ' fourth.
              .Finalise(msg, startTime, , , sqlex)
            Catch ex As Exception
              .Finalise(msg, startTime, , ex)
            Finally
              ' Runs on success and failure alike. The adapter is disposed here too, after the
              ' table has been filled.
              If conn IsNot Nothing Then conn.CloseConn()
              conn.Dispose()
              sqlDa.Dispose()
            End Try

            ' A failed fetch returns the unfiltered item without calling the max-rows handler or
            ' ApplyLinq, and the outer Finally still hides the hourglass.
            If .Success = False Then
              Return thisItem
            End If

          End With

        End If

        ' Fires for truncated data whether it came from the cache or was just fetched.
        If thisItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(thisItem)
        End If

        ' The dates were already matched exactly, so only the four other filters are applied to
        ' the cached table.
        Return thisItem.ApplyLinq(ClientID, ItemTypeID, JobID, TeamMemberUID)

      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveTimesheet with the given values and returns a ProcResult whose ReturnValue
    ''' holds the TimesheetID that the procedure leaves in its output parameter.
    ''' </summary>
    Public Function Save(ByVal ItemTypeID As System.Nullable(Of Integer), ByVal JobID As System.Nullable(Of Integer), ByVal Notes As String, ByVal TeamMemberUID As System.Nullable(Of Integer), ByVal TeamRoleID As System.Nullable(Of Integer), ByVal TimesheetDate As System.Nullable(Of System.DateTime), ByVal TimesheetHours As System.Nullable(Of Decimal), ByVal TimesheetID As System.Nullable(Of Integer)) As ZALRONOR.Common.DAL.Framework.ProcResult

      Dim procParams As New List(Of SqlParameter)
      Dim msg As String = Nothing

      RENNONOR.LastActivityDateTime = System.DateTime.Now

      Try

        procParams.Add(ParameterHelper.CreateParameter("ItemTypeID", SqlDbType.Int, ParameterDirection.Input, ItemTypeID))
        procParams.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        procParams.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        procParams.Add(ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID))
        procParams.Add(ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID))
        procParams.Add(ParameterHelper.CreateParameter("TimesheetDate", SqlDbType.Date, ParameterDirection.Input, TimesheetDate))
        procParams.Add(ParameterHelper.CreateParameter("TimesheetHours", SqlDbType.Decimal, ParameterDirection.Input, TimesheetHours))
        ' InputOutput, so the value the procedure leaves in this parameter can be read back after
        ' ExecuteNonQuery.
        procParams.Add(ParameterHelper.CreateParameter("TimesheetID", SqlDbType.Int, ParameterDirection.InputOutput, TimesheetID))

        Dim thisItem As New ZALRONOR.Common.DAL.Framework.ProcResult With {
          .ProcName = "usp_SaveTimesheet",
          .RootName = "Timesheet",
          .Parameters = procParams,
          .ProcType = Enums.ProcType.SAVE,
          .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
        }

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection

        Dim sqlCmd As SqlCommand
        Dim startTime As System.Int64 = System.DateTime.Now.Ticks

        Try

          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          sqlCmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTimesheet),
            .CommandText = thisItem.ProcName
          }
          sqlCmd.Parameters.AddRange(procParams.ToArray)

          sqlCmd.ExecuteNonQuery()

          ' The lookup uses the name "@TimesheetID", so it relies on CreateParameter giving that
          ' name. A DBNull result is turned into an exception, which the general Catch passes to
          ' Finalise.
          If sqlCmd.Parameters.Item("@TimesheetID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TimesheetID")
          Else
            ' A boxed Integer unboxes directly to Integer?. A value of any other type raises
            ' InvalidCastException, which goes to the general Catch.
            thisItem.ReturnValue = DirectCast(sqlCmd.Parameters.Item("@TimesheetID").Value, Integer?)
          End If

          thisItem.Finalise(msg, startTime)

        Catch sqlex As SqlException
          thisItem.Finalise(msg, startTime, , , sqlex)
        Catch ex As Exception
          thisItem.Finalise(msg, startTime, , ex)
        Finally

          ' This is in Finally, so the related caches are cleared even when the save failed, and
          ' the next Get on any of them reloads from the database.
          CacheExpiry.ExpireSaveRelatedCache

          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        Return thisItem


      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteTimesheet for one TimesheetID. Unlike Save, it reads nothing back, and the
    ''' result's state comes only from Finalise.
    ''' </summary>
    Public Function Delete(ByVal TimesheetID As System.Nullable(Of Integer)) As ZALRONOR.Common.DAL.Framework.ProcResult

      Dim procParams As New List(Of SqlParameter)
      Dim msg As String = Nothing

      RENNONOR.LastActivityDateTime = System.DateTime.Now

      Try

        procParams.Add(ParameterHelper.CreateParameter("TimesheetID", SqlDbType.Int, ParameterDirection.Input, TimesheetID))

        Dim thisItem As New ZALRONOR.Common.DAL.Framework.ProcResult With {
          .ProcName = "usp_DeleteTimesheet",
          .RootName = "Timesheet",
          .Parameters = procParams,
          .ProcType = Enums.ProcType.DELETE,
          .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
        }

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection

        Dim sqlCmd As SqlCommand
        Dim startTime As System.Int64 = System.DateTime.Now.Ticks

        Try

          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          sqlCmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTimesheet),
            .CommandText = thisItem.ProcName
          }
          sqlCmd.Parameters.AddRange(procParams.ToArray)

          sqlCmd.ExecuteNonQuery()

          thisItem.Finalise(msg, startTime)

        Catch sqlex As SqlException
          thisItem.Finalise(msg, startTime, , , sqlex)
        Catch ex As Exception
          thisItem.Finalise(msg, startTime, , ex)
        Finally

          ' Clears the same caches as Save, again whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache

          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        Return thisItem

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  ''' <summary>
  ''' Groups the cache clearing used after writes. Both methods clear the same three caches on
  ''' RENNONOR.DataLayer.
  ''' </summary>
  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
      ' The job cost and job cost summary caches are cleared along with the timesheet cache held
      ' by RENNONOR.DataLayer, so none of them keeps serving data fetched before the write.
      RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
      RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
      RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
