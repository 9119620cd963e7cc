' Reads and saves the application's current version numbers. Get takes no key, so it returns
' whichever unexpired cached entry expires last. When the cache is empty it runs
' usp_System_GetCurrentVersion, caps the rows at MaxRows and caches the result. Save runs
' usp_System_SaveCurrentVersion with build, major and minor numbers and returns the MajorVersion
' the procedure writes back as ProcResult.ReturnValue. After every save attempt it calls
' CacheExpiry.ExpireSaveRelatedCache.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports AppDBCredentials = ZALRONOR.Common.DAL.Framework.AppDBCredentials
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.CurrentVersion
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "CurrentVersion"
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one entry carries this ID; zero or duplicate matches give
				' False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get]() As CacheItem
			Dim dc As New CacheItem
			Dim result As CacheItem
			Dim authTicket As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Takes each entry once and re-adds only those whose expiry is still ahead, so
				' expired entries drop out. The count is fixed when the loop starts.
				For n = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
				Next

				' There is no key to filter on, so the first entry in latest-expiry order wins. An
				' empty list leaves dc without MasterData, which forces a database read.
				For Each item As CacheItem In CacheItemList.OrderByDescending(Function(o) o.ExpiryDateTime)
					dc = item
					Exit For
				Next

				'' If No Cache Item is found, get the data and push a new CacheItem to CacheItemList
				If dc.MasterData Is Nothing Then
					' Miss path: the current tick count becomes the CacheItemID that CacheExists
					' searches for.
					dc.CacheItemID = DateTime.Now.Ticks
					dc.ProcName = "usp_System_GetCurrentVersion"
					dc.RootName = "CurrentVersion"
					dc.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					dc.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
					dc.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
					dc.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
					Dim daoConn As New Connection
					Dim daoCmd As SqlCommand
					Dim sdpAdp As New SqlDataAdapter
					Dim dtMaster As New DataTable
					Dim t1 As Long = DateTime.Now.Ticks

					' SQLParameters is always empty for this item, so the procedure runs with no
					' parameters.
					dc.Parameters = dc.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						daoConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
						daoCmd = New SqlCommand With {
							.Connection = daoConn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = dc.QueryTimeout,
							.CommandText = dc.ProcName
						}
						daoCmd.Parameters.AddRange(dc.SQLParameters.ToArray)
						sdpAdp.SelectCommand = daoCmd
						dtMaster.BeginLoadData()
						sdpAdp.Fill(dtMaster)
						dtMaster.EndLoadData()

						' For example, with MaxRows 1 and 3 rows returned, only the first row is
						' kept and IsMaxRows is set. A Nothing MaxRows makes the comparison
						' Nothing, which counts as False.
						If dtMaster.Rows.Count > dc.MaxRows Then
							dc.IsMaxRows = True
							dtMaster = dtMaster.AsEnumerable.Take(dc.MaxRows.Value).CopyToDataTable
						End If

						dc.MasterData = dtMaster
						' Reached only when the fill did not throw, so failed reads are never
						' cached.
						CacheItemList.Add(dc)
						dc.Finalise(authTicket, t1, Nothing, Nothing, Nothing)
					Catch ex As SqlException
						dc.Finalise(authTicket, t1, Nothing, Nothing, ex)
					Catch ex As Exception
						dc.Finalise(authTicket, t1, Nothing, ex, Nothing)
					Finally
						daoConn?.CloseConn()
						daoConn.Dispose()
						sdpAdp.Dispose()
					End Try

					' Returns the failed item early; the outer Finally still hides the hourglass.
					If Not dc.Success Then Return dc
				End If

				' Runs on cache hits too, because IsMaxRows is stored with the cached entry.
				If dc.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(dc)
				result = dc
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

			Return result
		End Function
		''' <summary>
		''' Each Nothing argument is handed to CreateParameter as it is.
		''' </summary>
		Public Function Save(ByVal BuildVersion As Integer?, ByVal MajorVersion As Integer?, ByVal MinorVersion As Integer?) As ProcResult
			Dim daoParams As New List(Of SqlParameter)
			Dim result As ProcResult
			Dim authTicket As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				daoParams.Add(ParameterHelper.CreateParameter("BuildVersion", SqlDbType.Int, ParameterDirection.Input, BuildVersion))
				daoParams.Add(ParameterHelper.CreateParameter("MajorVersion", SqlDbType.Int, ParameterDirection.InputOutput, MajorVersion))
				daoParams.Add(ParameterHelper.CreateParameter("MinorVersion", SqlDbType.Int, ParameterDirection.Input, MinorVersion))
				' The ProcResult is built before the connection opens, so any failure below can
				' still be recorded on it through Finalise.
				result = New ProcResult With {.ProcName = "usp_System_SaveCurrentVersion", .RootName = "CurrentVersion", .Parameters = daoParams, .ProcType = Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

				RENNONOR.ShowDALHourGlass?.Invoke()
				Dim daoConn As New Connection
				Dim daoCmd As SqlCommand
				Dim t1 As Long = DateTime.Now.Ticks

				Try
					daoConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					' The timeout is looked up under the save procedure's own entry, not the read
					' procedure's.
					daoCmd = New SqlCommand With {
						.Connection = daoConn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveCurrentVersion),
						.CommandText = result.ProcName
					}
					daoCmd.Parameters.AddRange(daoParams.ToArray)
					daoCmd.ExecuteNonQuery()

					' A DBNull output becomes an exception, so the general Catch records the
					' failure through Finalise instead of leaving ReturnValue empty.
					If daoCmd.Parameters("@MajorVersion").Value Is DBNull.Value Then Throw New System.Exception("No value was returned for MajorVersion")
					' DirectCast unboxes the boxed Integer into Integer?.
					result.ReturnValue = DirectCast(daoCmd.Parameters("@MajorVersion").Value, Integer?)
					result.Finalise(authTicket, t1, Nothing, Nothing, Nothing)
				Catch ex As SqlException
					result.Finalise(authTicket, t1, Nothing, Nothing, ex)
				Catch ex As Exception
					result.Finalise(authTicket, t1, Nothing, ex, Nothing)
				Finally
					' Runs after success and failure alike, before the connection is closed.
					CacheExpiry.ExpireSaveRelatedCache()
					daoConn?.CloseConn()
					daoConn.Dispose()
				End Try

				' Returning from inside the Try still lets the outer Finally hide the hourglass
				' afterwards.
				Return result
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class

	Public Class CacheExpiry

		''' <summary>
		''' Called from Save's Finally block after every save attempt.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()

		End Sub
	End Class

	Public Class CacheItem
		Inherits ZALRONOR.Common.DAL.Framework.CacheItem

		''' <summary>
		''' The read procedure takes no arguments, so this list is always empty.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				Return result
			End Get
		End Property
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property
		Public Sub New()
		End Sub

	End Class

	Public Module Fields
		Public BUILDVERSION As String = "BUILDVERSION"
		Public MAJORVERSION As String = "MAJORVERSION"
		Public MINORVERSION As String = "MINORVERSION"
	End Module
End Namespace
