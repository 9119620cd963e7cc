' Serves cached, filtered results of the usp_System_GetDBScheduleJob procedure, keyed by
' HasEventLog, JobDefID, JobID and SchedulerID. Get first drops expired entries from
' CacheItemList. It then looks for a cached master set whose key covers the request, and only on a
' miss queries the database, stores the full result and records timing and errors through
' Finalise. On success the caller receives a new CacheItem from ApplyLinq holding just the
' matching rows. The Reset silo empties this list after its process procedure runs, which sends
' the next Get back to the database.
Imports System.Collections.Concurrent

Namespace Silos.DBScheduleJob

Public Class API

#Region "Fields"

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials


#End Region

#Region "Constructors"

	Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "Properties"

	''' <summary>
	''' Shared by every Get on this instance; items are added after a successful Fill and dropped by
	''' Get's expiry sweep.
	''' </summary>
	Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()

	Friend Property CacheName() As String = "DBScheduleJob"

	''' <summary>
	''' True only when exactly one item carries the ID; zero matches or duplicates give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region "Methods"

#Region "Select Proc"

	Public Function [Get](
			Optional HasEventLog As Boolean = Nothing,
			Optional JobDefID As Integer? = Nothing,
			Optional JobID As Integer? = Nothing,
			Optional SchedulerID As Integer? = Nothing) As CacheItem

		Dim cache As CacheItem = New CacheItem(
			 HasEventLog,
			 JobDefID,
			 JobID,
			 SchedulerID)

		Dim masterKey As String = Nothing

		ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
		Try

			'clean up any expired cache
			For n = 1 To Me.CacheItemList.Count
				Dim retval As CacheItem = Nothing
				If Me.CacheItemList.TryTake(retval) AndAlso retval.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(retval)
			Next

			' Latest-expiring entries are checked first, so the freshest matching set wins.
			For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime)
				' A truncated set may lack rows the request needs, so it is reused only for an
				' identical key.
				If item.IsMaxRows Then
					If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.HasEventLog, HasEventLog) AndAlso
					   ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.JobDefID, JobDefID) AndAlso
					   ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso
					   ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID) AndAlso
					   True Then
						cache = item
						Exit For
					End If
				Else
					' A complete set serves any request at least as narrow, since an item key of
					' null or False filters nothing. For example, an item with JobDefID 5 and null
					' other IDs matches a request for JobDefID 5 and JobID 9, which ApplyLinq then
					' narrows; a request for JobDefID 6 skips it.
					If item.HasEventLog AndAlso item.HasEventLog <> HasEventLog Then Continue For
					If item.JobDefID IsNot Nothing AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.JobDefID, JobDefID) Then Continue For
					If item.JobID IsNot Nothing AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.JobID, JobID) Then Continue For
					If item.SchedulerID IsNot Nothing AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID) Then Continue For
					cache = item
					Exit For
				End If
			Next

			' MasterData is still Nothing only when no cached item matched, so the new item built
			' above is filled from the database.
			If cache.MasterData Is Nothing Then

				' The tick count gives the new entry an ID that CacheExists and the ApplyLinq
				' results can trace back to.
				cache.CacheItemID = DateTime.Now.Ticks
				cache.ProcName = "usp_System_GetDBScheduleJob"
				cache.RootName = "DBScheduleJob"

				cache.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
				cache.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob)
				cache.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob)
				cache.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob)

				Dim conn As New Framework.Connection
				Dim cmd As SqlClient.SqlCommand
				Dim da As New SqlClient.SqlDataAdapter
				Dim dt As New DataTable
				Dim startTicks As Long

				startTicks = DateTime.Now.Ticks
				' Each read of SQLParameters builds a new list by calling CreateParameter again,
				' so the command below is not handed the list stored here.
				cache.Parameters = cache.SQLParameters
				Try

					ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

					conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

					cmd = New SqlClient.SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cache.QueryTimeout,
						.CommandText = cache.ProcName
					}
					cmd.Parameters.AddRange(cache.SQLParameters.ToArray)

					da.SelectCommand = cmd

					' Suspends notifications, index upkeep and constraint checks while Fill loads
					' rows.
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					Dim RowCount As Integer = dt.Rows.Count

					' A null MaxRows makes this comparison Nothing, which If treats as False, so
					' nothing is truncated. For example, MaxRows 500 with 750 rows keeps the first
					' 500 and sets IsMaxRows.
					If RowCount > cache.MaxRows Then
						cache.IsMaxRows = True
						dt = dt.AsEnumerable.Take(cache.MaxRows.Value).CopyToDataTable
					End If

					cache.MasterData = dt
					' Added before Finalise, so the entry stays cached whatever Finalise reports.
					Me.CacheItemList.Add(cache)

					cache.Finalise(masterKey, startTicks, Nothing, Nothing, Nothing)

				Catch ex As SqlClient.SqlException
					cache.Finalise(masterKey, startTicks, Nothing, Nothing, ex)
				Catch ex As Exception
					cache.Finalise(masterKey, startTicks, Nothing, ex, Nothing)
				Finally

					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()

					da.Dispose()

				End Try

				' On failure the item is returned unfiltered and without ApplyLinq, so callers
				' must check Success.
				If Not cache.Success Then
					Return cache
				End If

			End If

			If cache.IsMaxRows Then
				ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cache)
			End If

			' On this path callers get a new item, not the cached master entry.
			Return cache.ApplyLinq(
				 HasEventLog,
				 JobDefID,
				 JobID,
				 SchedulerID)

		Finally
			' Runs on every exit, including cache hits where the hourglass was never shown.
			ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

#End Region

#End Region

End Class

End Namespace
