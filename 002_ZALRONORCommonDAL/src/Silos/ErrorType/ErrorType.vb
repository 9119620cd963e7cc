Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq

Namespace Silos.ErrorType

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ErrorType"

		''' <summary>
		''' True only when exactly one cached item has this ID, so both zero and duplicate matches
		''' give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get]() As CacheItem

			Dim cacheItem As New CacheItem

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
					' ErrorType takes no filter, so any remaining item serves. The first one in
					' descending expiry order is the one that expires last.
					cacheItem = cacheItemToReturn
					Exit For
				Next

				' Determine if a value can be returned from cache.  If not then retrieve the data from the database.
				If cacheItem.MasterData Is Nothing Then

					' The current tick count becomes the ID that CacheExists matches on.
					cacheItem.CacheItemID = Date.Now.Ticks
					cacheItem.ProcName = "usp_System_GetErrorType"
					cacheItem.RootName = "ErrorType"
					cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					' The same key, 10076, selects the timeout, expiry and row limit for this
					' procedure.
					cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetErrorType)
					cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetErrorType)
					cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetErrorType)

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
						' SQLParameters is always empty for ErrorType, so the procedure is called
						' with no parameters.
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
						' A SqlException goes in the last argument and any other exception in the
						' fourth, so Finalise can tell them apart.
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

	End Class

	Public Class CacheExpiry

	End Class

	Public Class CacheItem : Inherits Framework.CacheItem

		''' <summary>
		''' Builds a new, empty list on every read.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Dim sqlParams As New List(Of SqlParameter)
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

	End Class

	Public Module Fields
		Public ADMINNAME As String = "ADMINNAME"
		Public ERRORTYPEID As String = "ERRORTYPEID"
		Public ERRORTYPENAME As String = "ERRORTYPENAME"
		Public ISERROR As String = "ISERROR"
		Public ISDALEXECUTION As String = "ISDALEXECUTION"
		Public ISLOGINVALIDATION As String = "ISLOGINVALIDATION"
		Public ISWEBLOGIN As String = "ISWEBLOGIN"
		Public ISWEBLOGINORLOGINVALIDATION As String = "ISWEBLOGINORLOGINVALIDATION"
		Public ISSQLEXCEPTION As String = "ISSQLEXCEPTION"
		Public ISSQLPERFORMANCE As String = "ISSQLPERFORMANCE"
		Public ISSQLRETRYSUCCESS As String = "ISSQLRETRYSUCCESS"
		Public ISSQLTIMEOUT As String = "ISSQLTIMEOUT"
	End Module

End Namespace
