Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser

''' <summary>The public API for the DAL layer for the DBUser table.</summary>
Public Class API

#Region "Private Variables"

	''' <summary>
	''' A new connection is opened from these credentials on every database call.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Cache Properties"

	''' <summary>
	''' Used as a thread-safe store. With no bounded capacity set, Add never blocks.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "DBUser"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item has this ID, so zero matches and several
			' matches both give False.
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region "Constructors/Destructors"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "Public Proc Methods"

	''' <summary>
	''' A public procedure that implements logic to Get the DBUser table.
	''' </summary>
	Public Function [Get](Optional DBUserID As Integer? = Nothing) As CacheItem
		'** Initialisation
		Dim cItem As New CacheItem(DBUserID)
		Dim errorLog As String = Nothing

		' Stamped at the start of every call, cache hits included.
		RENNONOR.LastActivityDateTime = DateTime.Now
		' The Finally hides the hour glass on every exit, including cache hits where Show was
		' never invoked, so the hide handler must tolerate an unmatched call.
		Try
			'------------------------------------------------------------
			' Evict any expired CacheItems from the Cache.
			'------------------------------------------------------------
			For n = 1 To CacheItemList.Count
				Dim thrownAwayItem As CacheItem = Nothing
				If CacheItemList.TryTake(thrownAwayItem) AndAlso thrownAwayItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(thrownAwayItem)
			Next

			'------------------------------------------------------------
			' 3-Way If Logic: (IsMaxRows OrElse Not IsMaxRows)
			' 
			' 1.) If Params exist: Is the Cached Item an exact match?
			' 2.) If No Params exist: Is there a previously Cached Set of data already?
			'------------------------------------------------------------

			'------------------------------------------------------------
			' Looking for item already in Cache
			'------------------------------------------------------------
			For Each itm In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
				'** 1.) MaxRows is True. It can never be "Partial" nor "Not Contained"
				If itm.IsMaxRows Then
					' Items are visited latest expiry first, so when several match, the one that
					' lives longest is returned.
					If GeneralHelpers.ExactMatch(itm.DBUserID, DBUserID) Then
						cItem = itm
						Exit For
					End If

					Continue For
				End If

				'** 2.) This is the match scenario. Return the current Cache as the Search Params were Not Give.
				If Not GeneralHelpers.ExactMatch(itm.DBUserID, DBUserID) Then
					Continue For
				End If

				cItem = itm
				Exit For
			Next

			'------------------------------------------------------------
			' Item doesn't exist in CacheItem collection. Call Database.
			'------------------------------------------------------------
			If cItem.MasterData Is Nothing Then
				'** Initialisation
				cItem.CacheItemID = DateTime.Now.Ticks

				'** Change Proc Name
				cItem.ProcName = "usp_Permissions_GetDBUser"
				cItem.RootName = "DBUser"

				'** Performance/DB Logging.
				cItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

				'** DB Timeout
				cItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser)

				'** Cache
				cItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser)
				' The same key sets the timeout, cache expiry and row cap for this read.
				cItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser)

				'------------------------------------------------------------
				'' Data Provision.
				'------------------------------------------------------------
				Dim con As New Connection()
				Dim sCmd As SqlCommand
				Dim sAdptr As New SqlDataAdapter
				Dim dTbl As New DataTable
				' Start time in ticks, passed to Finalise for timing. One tick is 100 ns, so
				' 10,000,000 ticks is one second.
				Dim sTime As Long = DateTime.Now.Ticks

				'** Paramaters
				cItem.Parameters = cItem.SQLParameters

				' Errors are recorded on the item by Finalise rather than thrown, so callers must
				' check Success.
				Try
					'** Show the Hour Glass
					RENNONOR.ShowDALHourGlass?.Invoke()

					con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

					'** Fire the Stored Proc
					sCmd = New SqlCommand()
					sCmd.Connection = con.Conn
					sCmd.CommandType = CommandType.StoredProcedure
					sCmd.CommandTimeout = cItem.QueryTimeout
					sCmd.CommandText = cItem.ProcName

					'** Pass Parameters
					sCmd.Parameters.AddRange(cItem.SQLParameters.ToArray())

					'** Fill the DataTable
					sAdptr.SelectCommand = sCmd

					' BeginLoadData suspends notifications, index upkeep and constraints while
					' Fill runs, and EndLoadData turns them back on.
					dTbl.BeginLoadData()
					sAdptr.Fill(dTbl)
					dTbl.EndLoadData()

					'** Possible MaxRows Check
					If dTbl.Rows.Count > cItem.MaxRows Then
						' The test is strictly greater, so a result of exactly MaxRows rows is not
						' flagged. With MaxRows = 500 and 620 rows returned, the first 500 in fill
						' order are kept and IsMaxRows is set.
						cItem.IsMaxRows = True
						dTbl = (From row In dTbl).Take(cItem.MaxRows).CopyToDataTable()
					End If

					'** Set the Data
					cItem.MasterData = dTbl

					'** Cache the data
					CacheItemList.Add(cItem)

					'** Handle Log Entry and Stop the Clock
					cItem.Finalise(errorLog, sTime, Nothing, Nothing, Nothing)
				Catch e As SqlException
					'** Log Entry for the SQL Exception and Stop the Clock
					cItem.Finalise(errorLog, sTime, Nothing, Nothing, e)
				Catch e As Exception
					'** Log Entry for the Generic Exception and Stop the Clock
					cItem.Finalise(errorLog, sTime, Nothing, e, Nothing)
				Finally
					'** Cleanup
					If con IsNot Nothing Then con.CloseConn()
					con.Dispose()
					sAdptr.Dispose()
				End Try

				' A failed item is returned straight away, so the max-rows handler is not invoked
				' for it.
				If Not cItem.Success Then
					Return cItem
				End If
			End If

			'------------------------------------------------------------
			' Action "If Max Rows" Warning. 
			'------------------------------------------------------------
			If cItem.IsMaxRows Then
				' This also runs for cache hits, so a capped set raises the warning each time it
				' is served from the cache.
				RENNONOR.HandleDALIsMaxRows?.Invoke(cItem)
			End If
			Return cItem

		Finally
			'** Hide the Hour Glass
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

#Region "Save"

	''' <summary>
	''' A public procedure that implements logic to Save to the DBUser table.
	''' </summary>
	Public Function Save(DBUserID As Integer?, DisplayName As String, EmailAddress As String, IsActive As Boolean, OfficePhone As String, TeamRoleID As Integer?, UserInitials As String, UserName As String, UserRoleID As Integer?, UserSignature As String, IsTestSystemUser As Boolean, HasTwoFactor As Boolean) As ProcResult
		'** Initialisation
		Dim sqlParams As New List(Of SqlParameter)
		Dim errorLog As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' InputOutput, so the procedure can write the ID back. It is read after
			' ExecuteNonQuery.
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserInitials", SqlDbType.VarChar, ParameterDirection.Input, UserInitials))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserSignature", SqlDbType.VarChar, ParameterDirection.Input, UserSignature))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsTestSystemUser", SqlDbType.Bit, ParameterDirection.Input, IsTestSystemUser))
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("HasTwoFactor", SqlDbType.Bit, ParameterDirection.Input, HasTwoFactor))
			Dim pResult As New ProcResult With {
				.ProcName = "usp_Permissions_SaveDBUser",
				.RootName = "DBUser",
				.Parameters = sqlParams,
				.ProcType = Constants.Enums.ProcType.SAVE,
				.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
			}

			'** Show the Hour Glass
			RENNONOR.ShowDALHourGlass?.Invoke()

			'------------------------------------------------------------
			' Data Retrieval.
			'------------------------------------------------------------
			Dim con As New Connection()
			Dim sCmd As SqlCommand
			Dim sTime As Long = DateTime.Now.Ticks

			' The Finally expires related caches whether the save succeeded or failed.
			Try
				con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

				'** Fire the Stored Proc
				sCmd = New SqlCommand()
				sCmd.Connection = con.Conn
				sCmd.CommandType = CommandType.StoredProcedure
				sCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUser)
				sCmd.CommandText = pResult.ProcName

				'** Pass Parameters (Uses a 'ToArray()' call to avoid an Exception in SqlParameter when read from server)
				sCmd.Parameters.AddRange(sqlParams.ToArray())

				'------------------------------------------------------------
				' Execute Save.
				'------------------------------------------------------------
				sCmd.ExecuteNonQuery()
				' A save that returns no ID is turned into an exception, caught below and recorded
				' as a failure, so the caller still receives a ProcResult rather than an
				' exception.
				If sCmd.Parameters("@DBUserID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DBUserID")
				' The output value is a boxed Int32, which DirectCast unboxes into Integer?.
				pResult.ReturnValue = DirectCast(sCmd.Parameters("@DBUserID").Value, Integer?)

				'** Handle Log Entry and Stop the Clock
				pResult.Finalise(errorLog, sTime, Nothing, Nothing, Nothing)
			Catch e As SqlException
				'** Log Entry for the SQL Exception and Stop the Clock
				pResult.Finalise(errorLog, sTime, Nothing, Nothing, e)
			Catch e As Exception
				'** Log Entry for the Generic Exception and Stop the Clock
				pResult.Finalise(errorLog, sTime, Nothing, e, Nothing)
			Finally
				'------------------------------------------------------------
				' Cache Expiration.
				'------------------------------------------------------------
				CacheExpiry.ExpireSaveRelatedCache()

				'** Cleanup
				If con IsNot Nothing Then con.CloseConn()
				con.Dispose()
			End Try

			Return pResult
		Finally
			'** Hide the Hour Glass
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

#End Region

#Region "Delete"

	''' <summary>
	''' A public procedure that implements logic to Delete from the DBUser table.
	''' </summary>
	Public Function Delete(DBUserID As Integer?) As ProcResult
		'** Initialisation
		Dim sqlParams As New List(Of SqlParameter)
		Dim errorLog As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' Input only, because nothing is read back after a delete.
			sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
			Dim pResult As New ProcResult With {
				.ProcName = "usp_Permissions_DeleteDBUser",
				.RootName = "DBUser",
				.Parameters = sqlParams,
				.ProcType = Constants.Enums.ProcType.DELETE,
				.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
			}

			'** Show the Hour Glass
			RENNONOR.ShowDALHourGlass?.Invoke()

			'------------------------------------------------------------
			' Data Retrieval.
			'------------------------------------------------------------
			Dim con As New Connection()
			Dim sCmd As SqlCommand
			Dim sTime As Long = DateTime.Now.Ticks

			' As in Save, related caches are expired in the Finally even when the delete fails.
			Try
				con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

				'** Fire the Stored Proc
				sCmd = New SqlCommand()
				sCmd.Connection = con.Conn
				sCmd.CommandType = CommandType.StoredProcedure
				sCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_DeleteDBUser)
				sCmd.CommandText = pResult.ProcName

				'** Pass Parameters (Uses a 'ToArray()' call to avoid an Exception in SqlParameter when read from server)
				sCmd.Parameters.AddRange(sqlParams.ToArray())

				'------------------------------------------------------------
				' Execute Delete.
				'------------------------------------------------------------
				sCmd.ExecuteNonQuery()

				'** Handle Log Entry and Stop the Clock
				pResult.Finalise(errorLog, sTime, Nothing, Nothing, Nothing)
			Catch e As SqlException
				'** Log Entry for the SQL Exception and Stop the Clock
				pResult.Finalise(errorLog, sTime, Nothing, Nothing, e)
			Catch e As Exception
				'** Log Entry for the Generic Exception and Stop the Clock
				pResult.Finalise(errorLog, sTime, Nothing, e, Nothing)
			Finally
				'------------------------------------------------------------
				' Cache Expiration.
				'------------------------------------------------------------
				CacheExpiry.ExpireDeleteRelatedCache()

				'** Cleanup
				If con IsNot Nothing Then con.CloseConn()
				con.Dispose()
			End Try

			Return pResult
		Finally
			'** Hide the Hour Glass
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

#End Region

#End Region

End Class
End Namespace
