' Serves vehicle model lookups from a shared in-memory cache and falls back to the
' usp_GetVehicleModel stored procedure, and it writes changes through the save and delete
' procedures. Get first drops expired entries, then looks for a cached result broad enough to
' answer the request. Only on a miss does it query the database, truncate the rows to the
' configured limit, store the new entry and record timing through Finalise. In both cases the
' answer comes from ApplyLinq, which filters the cached table down to the caller's arguments. Save
' and Delete each run their procedure on a new connection and then clear the related caches
' through CacheExpiry, whether or not the call succeeded.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Namespace Silos.VehicleModel
Public Class API
	Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

	' indexers
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one entry carries the ID; IDs are taken from
			' DateTime.Now.Ticks when an entry is loaded.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "VehicleModel"

	' constructor
	Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	' methods

	Public Function [Get](
	Optional ByVal IsActive As Boolean = False, _
	Optional ByVal ManufacturerID As Integer? = Nothing _
	) As CacheItem

		Dim item As New CacheItem(IsActive, ManufacturerID)
		Dim CacheItemToRemove As CacheItem
		Dim p As Framework.Connection
		Dim sqlCmd As SqlCommand
		Dim da As SqlDataAdapter
		Dim dt As DataTable
		Dim executionlog As String = Nothing
		Dim startTimeTicks As Long
		' Every public method stamps this before any work, so cache hits also count as activity.
		RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			' clear any expired cache items
			For n = 1 To CacheItemList.Count
				' The loop bound is evaluated once, so each entry present at the start is taken
				' exactly once and added back only if it has not yet expired.
				If CacheItemList.TryTake(CacheItemToRemove) AndAlso CacheItemToRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(CacheItemToRemove)
			Next

			'Check if there are any other equivalent cache item
			For Each CacheItemToRemove In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

				' A truncated entry holds only part of its result, so it is reused only for the
				' identical filter. An untruncated entry can answer a narrower request because
				' ApplyLinq filters it afterwards. For example, cached (False, Nothing) serves a
				' request for (True, 5).
				If CacheItemToRemove.IsMaxRows Then
					If GeneralHelpers.ExactMatch(CacheItemToRemove.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(CacheItemToRemove.ManufacturerID, ManufacturerID) Then
						item = CacheItemToRemove
						Exit For
					End If
				Else
					' Skip an entry that kept only active rows when the caller wants inactive rows
					' too.
					If CacheItemToRemove.IsActive AndAlso CacheItemToRemove.IsActive <> IsActive Then Continue For
					' An entry loaded for one manufacturer cannot answer a request for another
					' manufacturer or for all of them.
					If CacheItemToRemove.ManufacturerID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(CacheItemToRemove.ManufacturerID, ManufacturerID) Then Continue For
					item = CacheItemToRemove
					Exit For
				End If

			Next

			' if there are no equivalent cache items then retrieve record(s) from database
			If item.MasterData Is Nothing Then

				' On a miss, item is still the new entry, so it gets a fresh ID and per-procedure
				' settings before it is loaded.
				item.CacheItemID = DateTime.Now.Ticks
				item.ProcName = "usp_GetVehicleModel"
				item.RootName = "VehicleModel"
				item.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
				item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVehicleModel)
				item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVehicleModel)
				item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVehicleModel)

				p = New Framework.Connection
				sqlCmd = New SqlCommand
				da = New SqlDataAdapter
				dt = New DataTable
				startTimeTicks = DateTime.Now.Ticks
				' SQLParameters builds new parameter objects on each read, so the set stored here
				' is separate from the set attached to the command below.
				item.Parameters = item.SQLParameters

				Try
					' show user we are getting data
					RENNONOR.ShowDALHourGlass?.Invoke()

					p.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					sqlCmd.Connection = p.Conn
					sqlCmd.CommandType = CommandType.StoredProcedure
					sqlCmd.CommandTimeout = item.QueryTimeout
					sqlCmd.CommandText = item.ProcName
					sqlCmd.Parameters.AddRange(item.SQLParameters.ToArray())
					da.SelectCommand = sqlCmd
					' Bracketing Fill with BeginLoadData and EndLoadData suspends notifications,
					' index upkeep and constraints while rows load.
					dt.BeginLoadData()

					da.Fill(dt)

					dt.EndLoadData()

					' Example: with a MaxRows of 500 and 620 rows returned, only the first 500 are
					' kept and the entry is flagged. If MaxRows is Nothing, the comparison is not
					' True and nothing is cut.
					If dt.Rows.Count > item.MaxRows Then
						item.IsMaxRows = True
						dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
					End If

					item.MasterData = dt

					' add to collection
					CacheItemList.Add(item)
					' The entry is added to the cache before Finalise records the outcome.
					item.Finalise(executionlog, startTimeTicks)

				Catch ex As SqlException
					' SQL errors go to a different optional argument of Finalise than other
					' exceptions.
					item.Finalise(executionlog, startTimeTicks, , , ex)

				Catch ex As Exception
					item.Finalise(executionlog, startTimeTicks, , ex)

				Finally
					If p IsNot Nothing Then p.CloseConn()
					p.Dispose()
					da.Dispose()

				End Try

				' A failed load returns its entry with the recorded error instead of throwing.
				If Not item.Success Then Return item

			End If

			If item.IsMaxRows Then
				' Fires for truncated entries whether they were just loaded or found in the cache.
				RENNONOR.HandleDALIsMaxRows?.Invoke(item)
			End If

			Return item.ApplyLinq(IsActive, ManufacturerID)

		Finally
			' Runs on every exit, including cache hits where the hourglass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

	Public Function Save(
		ByVal IsActive As Boolean,
		ByVal ManufacturerID As Integer?,
		ByVal VehicleModelID As Integer?,
		ByVal VehicleModelName As String
	) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim result As ProcResult
		Dim sqlCmd As SqlCommand
		Dim executionlog As String = Nothing
		Dim startTimeTicks As Long
		RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			' Setup database parameters
			parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
			parameters.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
			' InputOutput: the procedure writes back the saved record's ID, which is read after
			' execution.
			parameters.Add(ParameterHelper.CreateParameter("VehicleModelID", SqlDbType.Int, ParameterDirection.InputOutput, VehicleModelID))
			parameters.Add(ParameterHelper.CreateParameter("VehicleModelName", SqlDbType.VarChar, ParameterDirection.Input, VehicleModelName))

			' setup procresult
			result = New ProcResult With {.ProcName = "usp_SaveVehicleModel", .RootName = "VehicleModel", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}
			result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

			' show user we are getting data
			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim p As New Framework.Connection
			startTimeTicks = DateTime.Now.Ticks
			Try

				p.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
				sqlCmd = New SqlCommand
				sqlCmd.Connection = p.Conn
				sqlCmd.CommandType = CommandType.StoredProcedure
				sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveVehicleModel)
				sqlCmd.CommandText = result.ProcName
				sqlCmd.Parameters.AddRange(parameters.ToArray())
				sqlCmd.ExecuteNonQuery()

				If sqlCmd.Parameters("@VehicleModelID").Value Is DBNull.Value Then
					' Thrown inside the inner Try, so the general catch records it and the caller
					' still receives a ProcResult.
					Throw New Exception("No value was returned for VehicleModelID")
				End If
				result.ReturnValue = CType(sqlCmd.Parameters("@VehicleModelID").Value, Integer?)
				result.Finalise(executionlog, startTimeTicks)

			Catch ex As SqlException
				result.Finalise(executionlog, startTimeTicks, , , ex)

			Catch ex As Exception
				result.Finalise(executionlog, startTimeTicks, , ex)

			Finally

				'Expire related cache
				CacheExpiry.ExpireSaveRelatedCache()

				' Reached after the related caches, including this class's own list, have been
				' cleared, on failure as well as success.
				If p IsNot Nothing Then p.CloseConn()
				p.Dispose()
			End Try

			Return result

		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function
	Public Function Delete(
		ByVal VehicleModelID As Integer?
	) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim result As ProcResult
		Dim sqlCmd As SqlCommand
		Dim executionlog As String = Nothing
		Dim startTimeTicks As Long
		RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			' Setup database parameters
			parameters.Add(ParameterHelper.CreateParameter("VehicleModelID", SqlDbType.Int, ParameterDirection.Input, VehicleModelID))

			' setup procresult
			result = New ProcResult With {.ProcName = "usp_DeleteVehicleModel", .RootName = "VehicleModel", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}
			result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

			' show user we are getting data
			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim p As New Framework.Connection
			startTimeTicks = DateTime.Now.Ticks
			Try

				p.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
				sqlCmd = New SqlCommand
				sqlCmd.Connection = p.Conn
				sqlCmd.CommandType = CommandType.StoredProcedure
				sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteVehicleModel)
				sqlCmd.CommandText = result.ProcName
				sqlCmd.Parameters.AddRange(parameters.ToArray())
				' The delete returns no value, so success is only the absence of an exception.
				sqlCmd.ExecuteNonQuery()
				result.Finalise(executionlog, startTimeTicks)

			Catch ex As SqlException
				result.Finalise(executionlog, startTimeTicks, , , ex)

			Catch ex As Exception
				result.Finalise(executionlog, startTimeTicks, , ex)

			Finally

				'Expire related cache
				CacheExpiry.ExpireDeleteRelatedCache()

				If p IsNot Nothing Then p.CloseConn()
				p.Dispose()
			End Try

			Return result

		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function
End Class
End Namespace
