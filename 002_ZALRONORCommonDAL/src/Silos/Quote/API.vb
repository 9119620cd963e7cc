Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System
Imports System.Collections
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Linq

Namespace Silos.Quote
''' <summary>
''' Data access for quotes. Reads go through usp_GetQuote and a per-instance cache. Saves use
''' usp_SaveQuote and deletes use usp_DeleteQuote. Every save or delete then clears the dependent
''' caches in CacheExpiry.
''' </summary>
Public Class API

	Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

	''' <summary>
	''' BlockingCollection lets concurrent callers add and take entries. The property is Friend so
	''' CacheExpiry can clear it through RENNONOR.DataLayer.
	''' </summary>
	Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
	Friend Property CacheName() As String = "Quote"

    'Cache Exists
    Public Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry carries this id. CacheItemID is the tick count
            ' stamped when the entry was populated, not a QuoteID.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#Region " Constructor "
    ''' <summary>
    ''' Ensure we get the appDBCredentials from the Application Constructor.
    ''' </summary>
    ''' <param name="appDbCredentials"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
        ' These credentials are kept for the object's lifetime and are used for every connection
        ' this class opens.
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

	''' <summary>
	''' Returns all the rows available in the Quote table.
	''' </summary>
	Public Function [Get](Optional ByVal QuoteID As Integer? = Nothing) As CacheItem

		' Get a new CacheItem reference here otherwise it will always have the latest CacheItemID
		Dim newCacheItem As CacheItem = New CacheItem(QuoteID)
		Dim uiFunctionName As String = Nothing
		' Activity is stamped before the cache lookup, so a cache hit also counts as activity.
		RENNONOR.LastActivityDateTime = Date.Now

		Try

			'Remove Old Items Now
			For n = 1 To CacheItemList.Count
				' An entry counts as expired once ExpiryDateTime is at or before now, boundary
				' included.
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			' Latest expiry first, so if several entries share a QuoteID, the most recently
			' populated one is used.
			For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

				' A truncated entry is still reused on an exact QuoteID match. The max-rows
				' callback below then fires again for it.
				If item.IsMaxRows = True Then
					If GeneralHelpers.ExactMatch(item.QuoteID, QuoteID) Then
						newCacheItem = item
						Exit For
					End If
					Continue For
				End If

				If Not GeneralHelpers.ExactMatch(item.QuoteID, QuoteID) Then
					Continue For
				End If
				newCacheItem = item
				Exit For

			Next

			'We didnt find the item in the cache so we need to populate it
			If newCacheItem.MasterData Is Nothing Then

				' Ticks are 100 ns units, so entries populated one second apart get ids 10,000,000
				' apart.
				newCacheItem.CacheItemID = Date.Now.Ticks
				newCacheItem.ProcName = "usp_GetQuote"
				newCacheItem.RootName = "Quote"
				newCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

#Region " SQL Connection & Initialise Query "
				' Timeout, expiry and row cap all come from the same key, so changing the key
				' moves all three.
				newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuote)
				newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuote)
				newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuote)
#End Region

				Dim cn As Framework.Connection = New Framework.Connection
				Dim cmd As SqlCommand
				Dim da As SqlDataAdapter = New SqlDataAdapter
				' Wrap the loader in a table so we can load the data and maintain column information.
				Dim tbl As DataTable = New DataTable
				' Start time in ticks, passed to every Finalise call below.
				Dim queryStartDate As Long = Date.Now.Ticks

				'Have to set this crap here so you can use a ? for the qo.QuoteID etc...
				newCacheItem.Parameters = newCacheItem.SQLParameters

				' Query failures are not rethrown. Finalise records them, and the caller sees them
				' through Success.
				Try

					' Show the wait cursor
					RENNONOR.ShowDALHourGlass?.Invoke()

					'Set the connection details from the pre-defined properties
					cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

					' Ensure Command Connection is set to our app connection
					cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}

					' Add the SQL parameters to the SqlCommand
					cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

					' Set the Sql Data Get Command
					da.SelectCommand = cmd

					tbl.BeginLoadData() ' Turns off notifications, index maintenance, and constraints while loading data.
					da.Fill(tbl)
					tbl.EndLoadData() ' Turns notifications, index maintenance, and constraints back on again.

					' Do your overflow checks.
					Dim RowCount = tbl.Rows.Count
					' Only a count strictly above MaxRows is truncated. For example, MaxRows 500
					' with 620 rows keeps the first 500 in procedure order and sets IsMaxRows.
					' Exactly 500 rows is not flagged. If MaxRows is 0 and rows come back, Take
					' yields nothing, CopyToDataTable throws, and the read fails through the
					' general catch.
					If RowCount > newCacheItem.MaxRows Then
						newCacheItem.IsMaxRows = True
						tbl = tbl.AsEnumerable().Take(newCacheItem.MaxRows).CopyToDataTable()
					End If

					'Set the master rows for the cache
					newCacheItem.MasterData = tbl

					' Add the newCacheItem to the Global Cache
					CacheItemList.Add(newCacheItem)

					' Reached only after the entry was cached. If anything earlier throws, nothing
					' is added and the next Get queries again.
					newCacheItem.Finalise(uiFunctionName, queryStartDate, Nothing, Nothing, Nothing)

					'Catch the error if any from SQL Server
				Catch ex As SqlException
					newCacheItem.Finalise(uiFunctionName, queryStartDate, Nothing, Nothing, ex)

					'Throw any application error we find.
				Catch ex As System.Exception
					newCacheItem.Finalise(uiFunctionName, queryStartDate, Nothing, ex, Nothing)

				Finally
					' Runs on success and on failure, so the connection and adapter are released
					' either way.
					If Not cn Is Nothing Then
						cn.CloseConn()
					End If
					cn.Dispose()
					da.Dispose()
				End Try

				' A failed read returns without the max-rows callback and is not cached.
				If Not newCacheItem.Success Then
					Return newCacheItem
				End If

			End If

			' Fires for fresh and cached truncated results alike.
			If newCacheItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
			End If

			Return newCacheItem

		Finally
			' Remove the wait cursor
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

#Region " QuoteSave "

	''' <summary>
	''' Use this function when the user elects to save a new Quote
	''' or when the want to update an existing Quote.
	''' </summary>
	''' <remarks>
	''' Uses "InputOutput" on the param that gets changed so that both data flows.
	''' Keep it as a reference otherwise the classes original will:
	''' 1. Not get updated (if Input)
	''' 2. Throw a primary key violation if you keep trying to save a new one. (If not Input Output)
    ''' </remarks>
    Public Function Save(
		ByVal AdditionalNotes As System.String, ByVal BuildTypeID As System.Int32?, ByVal CabTypeID As System.Int32?, ByVal ClientContactID As System.Int32?, ByVal ClientID As System.Int32?, ByVal EndClientID As System.Int32?, ByVal FileLocation As System.String, ByVal GVW As System.Decimal?, ByVal HeightDimensionTypeID As System.Int32?, ByVal IVAPrice As System.Decimal?, ByVal LengthDimensionTypeID As System.Int32?, ByVal ManufacturerID As System.Int32?, ByVal NoOfAxles As System.Int32?, ByVal Notes As System.String, ByVal ProductionYear As System.Int32?, ByVal QuoteByUID As System.Int32?, ByVal QuoteDate As System.DateTime?, ByVal QuoteID As System.Int32?, ByVal TotalExcVAT As System.Decimal?, ByVal VehicleHeight As System.Decimal?, ByVal VehicleLength As System.Decimal?, ByVal VehicleModelID As System.Int32?, ByVal VehicleQty As System.Int32?, ByVal VehicleWidth As System.Decimal?, ByVal WidthDimensionTypeID As System.Int32?) As ZALRONOR.Common.DAL.Framework.ProcResult

        'Create a generic list of SQLParameters
        Dim SqlParams As New List(Of SqlParameter)
		Dim uiFunctionName As String = Nothing
		RENNONOR.LastActivityDateTime = Date.Now

		' The outer Finally hides the wait cursor even when parameter building fails before it was
		' shown.
		Try

			' Add the parameters required for this procedure.
			SqlParams.Add(ParameterHelper.CreateParameter("AdditionalNotes", SqlDbType.VarChar, ParameterDirection.Input, AdditionalNotes))
			SqlParams.Add(ParameterHelper.CreateParameter("BuildTypeID", SqlDbType.Int, ParameterDirection.Input, BuildTypeID))
			SqlParams.Add(ParameterHelper.CreateParameter("CabTypeID", SqlDbType.Int, ParameterDirection.Input, CabTypeID))
			SqlParams.Add(ParameterHelper.CreateParameter("ClientContactID", SqlDbType.Int, ParameterDirection.Input, ClientContactID))
			SqlParams.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			SqlParams.Add(ParameterHelper.CreateParameter("EndClientID", SqlDbType.Int, ParameterDirection.Input, EndClientID))
			SqlParams.Add(ParameterHelper.CreateParameter("FileLocation", SqlDbType.VarChar, ParameterDirection.Input, FileLocation))
			SqlParams.Add(ParameterHelper.CreateParameter("GVW", SqlDbType.Decimal, ParameterDirection.Input, GVW))
			SqlParams.Add(ParameterHelper.CreateParameter("HeightDimensionTypeID", SqlDbType.Int, ParameterDirection.Input, HeightDimensionTypeID))
			SqlParams.Add(ParameterHelper.CreateParameter("IVAPrice", SqlDbType.Money, ParameterDirection.Input, IVAPrice))
			SqlParams.Add(ParameterHelper.CreateParameter("LengthDimensionTypeID", SqlDbType.Int, ParameterDirection.Input, LengthDimensionTypeID))
			SqlParams.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
			SqlParams.Add(ParameterHelper.CreateParameter("NoOfAxles", SqlDbType.Int, ParameterDirection.Input, NoOfAxles))
			SqlParams.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			SqlParams.Add(ParameterHelper.CreateParameter("ProductionYear", SqlDbType.Int, ParameterDirection.Input, ProductionYear))
			SqlParams.Add(ParameterHelper.CreateParameter("QuoteByUID", SqlDbType.Int, ParameterDirection.Input, QuoteByUID))
			' Sent as SQL Date, so any time of day on QuoteDate is dropped.
			SqlParams.Add(ParameterHelper.CreateParameter("QuoteDate", SqlDbType.[Date], ParameterDirection.Input, QuoteDate))
			' InputOutput, so the id assigned by usp_SaveQuote comes back after ExecuteNonQuery.
			SqlParams.Add(ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.InputOutput, QuoteID))
			SqlParams.Add(ParameterHelper.CreateParameter("TotalExcVAT", SqlDbType.Money, ParameterDirection.Input, TotalExcVAT))
			SqlParams.Add(ParameterHelper.CreateParameter("VehicleHeight", SqlDbType.Decimal, ParameterDirection.Input, VehicleHeight))
			SqlParams.Add(ParameterHelper.CreateParameter("VehicleLength", SqlDbType.Decimal, ParameterDirection.Input, VehicleLength))
			SqlParams.Add(ParameterHelper.CreateParameter("VehicleModelID", SqlDbType.Int, ParameterDirection.Input, VehicleModelID))
			SqlParams.Add(ParameterHelper.CreateParameter("VehicleQty", SqlDbType.Int, ParameterDirection.Input, VehicleQty))
			SqlParams.Add(ParameterHelper.CreateParameter("VehicleWidth", SqlDbType.Decimal, ParameterDirection.Input, VehicleWidth))
			SqlParams.Add(ParameterHelper.CreateParameter("WidthDimensionTypeID", SqlDbType.Int, ParameterDirection.Input, WidthDimensionTypeID))

			' Carries the procedure name and parameters into Finalise, along with the SAVE type.
			Dim result = New ProcResult With {.ProcName = "usp_SaveQuote", .RootName = "Quote", .Parameters = SqlParams, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

			' Show the wait cursor
            RENNONOR.ShowDALHourGlass?.Invoke()

			Dim cn As ZALRONOR.Common.DAL.Framework.Connection = New ZALRONOR.Common.DAL.Framework.Connection

			Dim cmd As SqlClient.SqlCommand
			Dim queryStartDate As Long = Date.Now.Ticks

			Try

				' Set the connection details
				cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

				' Ensure Command Connection is set to our app connection
				cmd = New SqlClient.SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveQuote), .CommandText = result.ProcName}

				' Add the SQL parameters to the SqlCommand
				cmd.Parameters.AddRange(SqlParams.ToArray)

				' Save the Quote to Datalayer.
				cmd.ExecuteNonQuery()

				'With all OUTPUT invocations we must specify the criteria used.
				If cmd.Parameters("@QuoteID").Value Is DBNull.Value Then Throw New Exception("No value was returned for QuoteID")
				' DBNull is checked first because DirectCast of DBNull to Integer? throws. Either
				' way the failure lands in the general catch.
				result.ReturnValue = DirectCast(cmd.Parameters("@QuoteID").Value, Integer?)

				result.Finalise(uiFunctionName, queryStartDate, Nothing, Nothing, Nothing)

				'Catch the error if any from SQL Server
			Catch ex As SqlException
				result.Finalise(uiFunctionName, queryStartDate, Nothing, Nothing, ex)

				'Throw any application error we find.
			Catch ex As System.Exception
				result.Finalise(uiFunctionName, queryStartDate, Nothing, ex, Nothing)

			Finally

                ' Dependent caches are cleared in Finally, so a failed save still empties them.
                CacheExpiry.ExpireSaveRelatedCache()

				If Not cn Is Nothing Then cn.CloseConn()

				cn.Dispose()

			End Try

			' ReturnValue holds the new or existing QuoteID only when the procedure returned one.
			Return result

		Finally
			' Remove the wait cursor
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

#Region " QuoteDelete "

	''' <summary>
	''' Using the QuoteID we can Delete the Quote.
    ''' </summary>
    Public Function Delete(ByVal QuoteID As System.Int32?) As ZALRONOR.Common.DAL.Framework.ProcResult

        'Create a generic list of SQLParameters
        Dim SqlParams As New List(Of SqlParameter)
		Dim uiFunctionName As String = Nothing
		RENNONOR.LastActivityDateTime = Date.Now

		Try

			' Add the parameters required for this procedure.
			SqlParams.Add(ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))

			' No output parameter here. The outcome is reported only through Finalise on the
			' result.
			Dim result = New ProcResult With {.ProcName = "usp_DeleteQuote", .RootName = "Quote", .Parameters = SqlParams, .ProcType = Constants.Enums.ProcType.DELETE, .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

			' Show the wait cursor
            RENNONOR.ShowDALHourGlass?.Invoke()

			Dim cn As ZALRONOR.Common.DAL.Framework.Connection = New ZALRONOR.Common.DAL.Framework.Connection

			Dim cmd As SqlCommand
			Dim queryStartDate As Long = Date.Now.Ticks

			Try

				' Set the connection details
				cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

				' Ensure Command Connection is set to our app connection
				cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteQuote), .CommandText = result.ProcName}

				' Add the SQL parameters to the SqlCommand
				cmd.Parameters.AddRange(SqlParams.ToArray)

				' Delete the Quote.
				cmd.ExecuteNonQuery()

				result.Finalise(uiFunctionName, queryStartDate, Nothing, Nothing, Nothing)

				'Catch the error if any from SQL Server
			Catch ex As SqlException
				result.Finalise(uiFunctionName, queryStartDate, Nothing, Nothing, ex)

				'Throw any application error we find.
			Catch ex As System.Exception
				result.Finalise(uiFunctionName, queryStartDate, Nothing, ex, Nothing)

			Finally

                ' As with save, a failed delete still clears the dependent caches.
                CacheExpiry.ExpireDeleteRelatedCache()

				If Not cn Is Nothing Then cn.CloseConn()

				cn.Dispose()

			End Try

			Return result

		Finally
			' Remove the wait cursor
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

End Class
End Namespace
