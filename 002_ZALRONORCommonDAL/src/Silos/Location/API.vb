Imports ZALRONOR.Common.DAL.Framework
Imports System.Linq
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports System.ComponentModel
Imports System.Collections.Concurrent
Namespace Silos.Location
    ''' <summary>
    ''' Holds the cached results of usp_GetLocation for this data layer. CacheExpiry empties the
    ''' list after any Location save.
    ''' </summary>
    Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "Location"

		''' <summary>
		''' <para>Returns True if exactly one cached item has the given cache item ID.</para>
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' Zero matches and duplicate IDs both give False. IDs come from
				' DateTime.Now.Ticks, so two entries created in the same tick make both unfindable
				' here.
				Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Region " Public Members "

		''' <summary>
		''' <para>Returns the Location silo.</para>
		''' </summary>
		''' <remarks>
		''' <para>The Location silo represents a physical location that is configured to allow stock to be allocated to it.</para>
		''' <para>If LocationID is specified, an exact match is required. If omitted, the default Location is returned.</para>
		''' <para>The stored procedure used to retrieve data is usp_GetLocation.</para>
		''' </remarks>
		Public Function [Get](Optional ByVal LocationID As System.Nullable(Of Integer) = Nothing) As CacheItem

			' Look for cache match.
			Dim locationCacheItem As New CacheItem(LocationID)
			Dim errorMessage As String = Nothing

			' Set historic datetime stamp, so we know when last DAL request was made on current RENNONOR.
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' Expiry is checked against the local clock on every call, before any lookup.
				For n = 1 To Me.CacheItemList.Count
					Dim item As CacheItem = Nothing
					If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
				Next

				' Try to retrieve item from cached list. Get best match.
				For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

					' Find first. If IsMaxRows, then this is matched only if precisely matched.
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
							locationCacheItem = item
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
							locationCacheItem = item
							Exit For
						End If
					End If

				Next

				' No cached match was found, so the item built at the top is filled from the
				' database and becomes the new cache entry.
				If locationCacheItem.MasterData Is Nothing Then

					locationCacheItem.CacheItemID = DateTime.Now.Ticks
					locationCacheItem.ProcName = "usp_GetLocation"
					locationCacheItem.RootName = "Location"
					locationCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					' The same key, 10006, selects the timeout, expiry and row limit for this
					' silo. Keep the three calls in step.
					locationCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation)
					locationCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation)
					locationCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation)

					' Establish connection.
					Dim dbConn As New Framework.Connection

					Dim dbCmd As SqlCommand
					Dim dbAdapter As New SqlDataAdapter
					Dim masterData As New DataTable
					Dim startTicks As Long = DateTime.Now.Ticks

					' SQLParameters builds a new list on each read, so the list kept in Parameters
					' is separate from the one given to the command.
					locationCacheItem.Parameters = locationCacheItem.SQLParameters

					Try

						RENNONOR.ShowDALHourGlass?.Invoke

						' Open connection.
						dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

						' Create the command object.
						dbCmd = New SqlCommand() With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = locationCacheItem.QueryTimeout, .CommandText = locationCacheItem.ProcName}

						' Associate parameters with stored procedure.
						dbCmd.Parameters.AddRange(locationCacheItem.SQLParameters.ToArray)

						' Gets the master data.
						dbAdapter.SelectCommand = dbCmd
						' Turns off notifications, index upkeep and constraint checks until
						' EndLoadData, so the fill runs as one bulk load.
						masterData.BeginLoadData()

						dbAdapter.Fill(masterData)
						masterData.EndLoadData()

						' Check MaxRows property is populated, and check rows don't exceed this.
						If masterData.Rows.Count > locationCacheItem.MaxRows Then
							locationCacheItem.IsMaxRows = True
							masterData = masterData.AsEnumerable.Take(locationCacheItem.MaxRows).CopyToDataTable
						End If

						' Sets the data to the cacheitem's masterdata property.
						locationCacheItem.MasterData = masterData

						' Add cache to list.
						Me.CacheItemList.Add(locationCacheItem)

						locationCacheItem.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing)

					Catch sqlExp As SqlClient.SqlException

						locationCacheItem.Finalise(errorMessage, startTicks, Nothing, Nothing, sqlExp)

					Catch ex As Exception

						locationCacheItem.Finalise(errorMessage, startTicks, Nothing, ex, Nothing)

					Finally

						' Close connection.
						If dbConn IsNot Nothing Then dbConn.CloseConn()

						dbConn.Dispose()

						dbAdapter.Dispose()

					End Try

					' A failed load returns here, without calling the max-rows handler.
					If Not locationCacheItem.Success Then
						Return locationCacheItem
					End If

				End If

				' This also runs on cache hits, so the handler fires every time a truncated result
				' is returned.
				If locationCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(locationCacheItem)

				' Return data.
				Return locationCacheItem


			Finally

				' Runs on every path, including cache hits where the hourglass was never shown.
				RENNONOR.HideDALHourGlass?.Invoke

			End Try

		End Function

		''' <summary>
		''' <para>Saves the Location silo.</para>
		''' </summary>
		''' <remarks>
		''' <para>The Location silo represents a physical location that is configured to allow stock to be allocated to it.</para>
		''' <para>If the LocationID value is not passed in (or Nothing) a new record will be created and the generated Location ID returned in the Return Value.</para>
		''' <para>After the save attempt, existing caches for associated silos are expired, forcing new requests to source new data from the relevant stored procedures. Any references to older data silos and consequently clones of them will be inaccurate and should be updated accordingly.</para>
		''' <para>The stored procedure used to save the data is usp_SaveLocation.</para>
		''' </remarks>
		Public Function Save(ByVal AddressID As System.Nullable(Of Integer), ByVal DefaultStockLocationID As System.Nullable(Of Integer), ByVal IsActive As Boolean, ByVal LocationID As System.Nullable(Of Integer), ByVal LocationName As String, ByVal Notes As String, ByVal PhoneNo As String) As ProcResult

			' Stores parameters.
			Dim dbParameters As New List(Of SqlParameter)
			Dim errorMessage As String = Nothing

			' Set historic datetime stamp, so we know when last DAL request was made on current RENNONOR.
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				dbParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
				dbParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DefaultStockLocationID", SqlDbType.Int, ParameterDirection.Input, DefaultStockLocationID))
				dbParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				' InputOutput: Nothing asks for a new record, and the procedure writes the
				' generated or existing ID back.
				dbParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.InputOutput, LocationID))
				dbParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationName", SqlDbType.VarChar, ParameterDirection.Input, LocationName))
				dbParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
				dbParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PhoneNo", SqlDbType.VarChar, ParameterDirection.Input, PhoneNo))

				Dim saveResult As New ProcResult() With {.ProcName = "usp_SaveLocation", .RootName = "Location", .Parameters = dbParameters, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

				RENNONOR.ShowDALHourGlass?.Invoke

				Dim dbConn As New Framework.Connection
				Dim dbCmd As SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks

				Try

					' Open connection.
					dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

					' Create the command object.
					dbCmd = New SqlCommand() With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveLocation), .CommandText = saveResult.ProcName}

					' Associate parameters with stored procedure.
					dbCmd.Parameters.AddRange(dbParameters.ToArray)

					' Execute stored procedure.
					dbCmd.ExecuteNonQuery()

					' This name must match the one CreateParameter gives the LocationID parameter.
					If dbCmd.Parameters("@LocationID").Value Is System.DBNull.Value Then
						' A missing ID is turned into a failed result through the general catch,
						' not returned as Nothing.
						Throw New Exception("No value was returned for LocationID")
					Else
						saveResult.ReturnValue = DirectCast(dbCmd.Parameters("@LocationID").Value, Integer?)
					End If

					saveResult.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing)

				Catch sqlExp As SqlClient.SqlException

					saveResult.Finalise(errorMessage, startTicks, Nothing, Nothing, sqlExp)

				Catch ex As Exception

					saveResult.Finalise(errorMessage, startTicks, Nothing, ex, Nothing)

				Finally

					' This is in Finally, so dependent caches are cleared after every attempt,
					' whether or not it succeeded, and before the connection closes.
					CacheExpiry.ExpireSaveRelatedCache

					' Close connection.
					If dbConn IsNot Nothing Then dbConn.CloseConn()

					dbConn.Dispose()

				End Try

				Return saveResult

			Finally

				RENNONOR.HideDALHourGlass?.Invoke

			End Try

		End Function

#End Region

	End Class
End Namespace
