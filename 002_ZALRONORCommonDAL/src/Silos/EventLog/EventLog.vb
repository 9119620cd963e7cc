Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.EventLog

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "EventLog"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this ID, so both zero and duplicate
				' matches give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional EventLogID As Integer? = Nothing) As CacheItem

			' The requested ID is stored on the item, so on a cache miss SQLParameters passes it
			' to the procedure.
			Dim cacheItem As New CacheItem(EventLogID)

			Dim errorMessage As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Items at or past ExpiryDateTime are removed before the lookup, so an expired
				' item is never returned.
				For n = 1 To CacheItemList.Count
					Dim cacheItemToRemove As CacheItem = Nothing
					If CacheItemList.TryTake(cacheItemToRemove) AndAlso cacheItemToRemove.ExpiryDateTime > Date.Now Then CacheItemList.Add(cacheItemToRemove)
				Next

				' Get the latest non-expired cache version
				For Each cacheItemToReturn In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' MaxRows Maintenance
					If cacheItemToReturn.IsMaxRows Then
						' Both branches behave the same. The first item in descending expiry order
						' whose EventLogID passes GeneralHelpers.ExactMatch is reused, and any
						' other item is skipped.
						If GeneralHelpers.ExactMatch(cacheItemToReturn.EventLogID, EventLogID) Then
							cacheItem = cacheItemToReturn
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(cacheItemToReturn.EventLogID, EventLogID) Then
							cacheItem = cacheItemToReturn
							Exit For
						Else
							Continue For
						End If
					End If
				Next

				' Determine if a value can be returned from cache.  If not then retrieve the data from the database.
				If cacheItem.MasterData Is Nothing Then

					' The current tick count becomes the ID that CacheExists matches on.
					cacheItem.CacheItemID = Date.Now.Ticks
					cacheItem.ProcName = "usp_System_GetEventLog"
					cacheItem.RootName = "EventLog"
					cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					' The same key, 10019, selects the timeout, expiry and row limit for this
					' procedure.
					cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetEventLog)
					cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetEventLog)
					cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetEventLog)

					' Execute SQL via a data adapter
					Dim sqlConn As New Framework.Connection
					Dim sqlCmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable

					' Get start ticks for diagnostics
					Dim queryPerformanceStartTicks As Long = Date.Now.Ticks

					' Transfer the master cacheItem filter values to the parameters
					cacheItem.Parameters = cacheItem.SQLParameters

					Try

						' Show the hour glass
						RENNONOR.ShowDALHourGlass?.Invoke()

						' Open the connection
						sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

						' Create the SQLCommand and set it as the SelectCommand for the data adapter
						sqlCmd = New SqlCommand() With {
											.Connection = sqlConn.Conn,
											.CommandType = CommandType.StoredProcedure,
											.CommandTimeout = cacheItem.QueryTimeout,
											.CommandText = cacheItem.ProcName}
						' SQLParameters creates new SqlParameter objects on each read, so these
						' are separate from the ones stored in Parameters.
						sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
						da.SelectCommand = sqlCmd

						' Fill the data table.  This connection will be open as long as the data reader is doing it's thing.
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						' Cater for MaxRows
						Dim returnedRowCount = dt.Rows.Count
						If returnedRowCount > cacheItem.MaxRows Then
							cacheItem.IsMaxRows = True
							' With MaxRows 500 and 620 rows returned, the first 500 are kept and
							' IsMaxRows is set. Exactly 500 rows is not flagged.
							dt = dt.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable()
						End If

						' Populate the master data and return it
						cacheItem.MasterData = dt

						' Cache the cacheItem
						CacheItemList.Add(cacheItem)

						' The item is added to the cache only after a completed fill, so a failed
						' query leaves nothing cached and the next call queries again.
						cacheItem.Finalise(errorMessage,
							 queryPerformanceStartTicks, Nothing, Nothing, Nothing)

					Catch sqlEx As SqlException
						cacheItem.Finalise(errorMessage,
										   queryPerformanceStartTicks, Nothing, Nothing,
										   sqlEx)
					Catch ex As Exception
						cacheItem.Finalise(errorMessage,
										   queryPerformanceStartTicks, Nothing,
										   ex, Nothing)
					Finally

						' Runs on success and on failure, so the connection is closed and the
						' adapter released either way.
						If sqlConn IsNot Nothing Then
							sqlConn.CloseConn()
						End If
						sqlConn.Dispose()
						da.Dispose()

					End Try

					' return the error if no success
					If cacheItem.Success = False Then
						' A failed result returns before the max-rows handler, which therefore
						' only sees loaded data.
						Return cacheItem
					End If

				End If

				' Check for MaxRows before returning the data - this process will remove the
				' initial cacheItem thereby allowing the master data to be loaded if it is on 
				' the same page.  This also prevents a master data load storm.
				If cacheItem.IsMaxRows Then
					' This also runs on cache hits, because the flag stays on the cached item.
					RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
				End If

				Return cacheItem

			Finally
				' Hide the Hour Glass
				RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' EventLogID is sent as InputOutput, and the value the procedure leaves in it becomes
		''' ReturnValue. Errors do not reach the caller as exceptions, so callers must check the
		''' returned ProcResult.
		''' </summary>
		Public Function Save(ByVal EventLogID As Integer?,
							 ByVal EventName As String,
							 ByVal JobID As Integer?,
							 ByVal ScheduleDateTime As DateTime?,
							 ByVal ScheduleID As Integer?,
							 ByVal SchedulerID As Integer?,
							 ByVal UserName As String,
							 ByVal EventTypeID As Integer?) As ProcResult

			Dim sqlParams As New List(Of SqlParameter)

			Dim errorMessage As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' Set up the parameters
				sqlParams.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.InputOutput, EventLogID))
				sqlParams.Add(ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, EventName))
				sqlParams.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
				sqlParams.Add(ParameterHelper.CreateParameter("ScheduleDateTime", SqlDbType.DateTime, ParameterDirection.Input, ScheduleDateTime))
				sqlParams.Add(ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID))
				sqlParams.Add(ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))
				sqlParams.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
				sqlParams.Add(ParameterHelper.CreateParameter("EventTypeID", SqlDbType.Int, ParameterDirection.Input, EventTypeID))

				' Create a ProcResult object to store the list of parameters and the type of save process
				Dim procResult As New ProcResult With {.ProcName = "usp_System_SaveEventLog",
					.RootName = "EventLog",
					.Parameters = sqlParams,
					.ProcType = Enums.ProcType.SAVE,
					.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

				' Show the hour glass
				RENNONOR.ShowDALHourGlass?.Invoke()

				' Execute the sql
				Dim sqlConn As New Framework.Connection
				Dim sqlCmd As SqlCommand
				' Get start ticks for diagnostics
				Dim queryPerformanceStartTicks As Long = Date.Now.Ticks
				' Timing starts before the connection opens, so the logged duration includes
				' opening it.
				Try

					' Open the connection
					sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

					' Create the SQLCommand
					sqlCmd = New SqlCommand() With {
											 .Connection = sqlConn.Conn,
											 .CommandType = CommandType.StoredProcedure,
											 .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveEventLog),
											 .CommandText = procResult.ProcName}

					' Add the parameters
					sqlCmd.Parameters.AddRange(sqlParams.ToArray)

					' Execute the command
					sqlCmd.ExecuteNonQuery()

					' Get the identity value out
					If sqlCmd.Parameters("@EventLogID").Value Is DBNull.Value Then Throw New Exception("No value was returned for EventLogID")
					' Reached only when the procedure set EventLogID. A DBNull value throws above
					' and is reported through the general Catch as a failed result.
					procResult.ReturnValue = sqlCmd.Parameters("@EventLogID").Value

					' Return the procResult object - The connection will be closed by the connection class' IDisposable implementation
					procResult.Finalise(errorMessage,
							 queryPerformanceStartTicks, Nothing, Nothing, Nothing)

				Catch sqlEx As SqlException
					procResult.Finalise(errorMessage,
										queryPerformanceStartTicks, Nothing, Nothing,
										sqlEx)
				Catch ex As Exception
					' A SqlException goes in the last argument and any other exception in the
					' fourth.
					procResult.Finalise(errorMessage,
										queryPerformanceStartTicks, Nothing,
										ex, Nothing)
				Finally

					' Expire the cache
					CacheExpiry.ExpireSaveRelatedCache()

					If sqlConn IsNot Nothing Then
						' Ensure that the connection is closed
						sqlConn.CloseConn()
					End If
					' Dispose follows CloseConn on every path, including after a failed open.
					sqlConn.Dispose()

				End Try

				Return procResult

			Finally
				' Hide the Hour Glass
				RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class

	Public Class CacheExpiry

		''' <summary>
		''' Called from Save's Finally, so these caches are cleared whether or not the save
		''' succeeded. EventLog's own CacheItemList is not cleared here, so cached EventLog reads
		''' remain until they expire.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()

			RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
			RENNONOR.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()

		End Sub

	End Class

	Public Class CacheItem : Inherits Framework.CacheItem

		Public Property EventLogID() As Integer?

		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Dim sqlParams As New List(Of SqlParameter)
				' Each read builds a new parameter holding the current EventLogID, including
				' Nothing when no ID was requested.
				sqlParams.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID))
				Return sqlParams
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim sqlParams As New List(Of SqlParameter)
				sqlParams.AddRange(SQLParameters)
				Return sqlParams
			End Get
		End Property

		''' <summary>
		''' Leaves EventLogID as Nothing.
		''' </summary>
		Public Sub New()
		End Sub

		Public Sub New(EventLogID As Integer?)
			Me.EventLogID = EventLogID
		End Sub

	End Class

	Public Module Fields
		Public EVENTDATE As String = "EVENTDATE"
		Public EVENTLOGID As String = "EVENTLOGID"
		Public EVENTNAME As String = "EVENTNAME"
		Public EVENTSECONDS As String = "EVENTSECONDS"
		Public EVENTSTATUSID As String = "EVENTSTATUSID"
		Public ISSCHEDULED As String = "ISSCHEDULED"
		Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
		Public JOBID As String = "JOBID"
		Public NOTES As String = "NOTES"
		Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
		Public SCHEDULEID As String = "SCHEDULEID"
		Public SCHEDULENAME As String = "SCHEDULENAME"
		Public SCHEDULERID As String = "SCHEDULERID"
		Public SCHEDULERSERVERNAME As String = "SCHEDULERSERVERNAME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public USERNAME As String = "USERNAME"
		Public ENDLOCALDATETIME As String = "ENDLOCALDATETIME"
		Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
		Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
	End Module

End Namespace
