Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Extensions.Reflection
Imports ZALRONOR.Common.Extensions.Bytes
Imports ZALRONOR.Common.Helpers

Namespace Silos.Product_SimpleList

	''' <summary>
	''' Each API instance keeps its own CacheItemList, so separate instances never share cached
	''' data.
	''' </summary>
	Public Class API

		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Product_SimpleList"

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' True only when exactly one item has this id. Two items with the same id count as not
		''' cached.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.
					Where(Function(item) item.CacheItemID = id).
					Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Serves the request from a matching cached set or loads one from the database. It then
		''' returns a filtered copy, or the unfiltered item when the load fails.
		''' </summary>
		Public Function [Get](Optional IsActive As Boolean = False, Optional ProductTypeID As Integer? = Nothing) As CacheItem

			' the intended return cache item
			Dim _cache As New CacheItem(IsActive, ProductTypeID)

			Dim _ctx As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				' delete all expired caches first
				Dim _item As CacheItem
				' An item is expired once its ExpiryDateTime is at or before now.
				' Each item present at the start is taken once; unexpired ones are put back.
				Dim _pending As Integer = CacheItemList.Count
				Do While _pending > 0 AndAlso CacheItemList.TryTake(_item)
					_pending -= 1
					If _item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(_item)
				Loop

				' see if there's already a full cache for this data
				For Each _item In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

					' A truncated set may be missing rows, so it is reused only when both filters
					' match exactly.
					If _item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(_item.IsActive, IsActive) AndAlso
							 GeneralHelpers.ExactMatch(_item.ProductTypeID, ProductTypeID) Then
							_cache = _item
							Exit For
						End If
						Continue For
					ElseIf _item.IsActive AndAlso Not _item.IsActive = IsActive Then
						' A set loaded with only active rows cannot answer a request that also
						' wants inactive rows.
						Continue For
					ElseIf _item.ProductTypeID IsNot Nothing AndAlso
					Not GeneralHelpers.ExactMatch(_item.ProductTypeID, ProductTypeID) Then
						' A set loaded for one product type cannot serve another type or all
						' types.
						Continue For
					End If

					' This full set is a superset of the request, and ApplyLinq narrows it down.
					_cache = _item
					Exit For

				Next _item

				' if the specific cache type / variation isn't an exact match we need to retrieve the FULL master data set from DB and save it to cache
				If _cache.MasterData Is Nothing Then

					' set up cache package ready to populate - don't add any where clauses or you may end up with just a fraction of the DB content
					_cache.CacheItemID = DateTime.Now.Ticks
					_cache.ProcName = "usp_GetProduct_SimpleList"
					_cache.RootName = "Product_SimpleList"
					_cache.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					_cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_SimpleList)
					_cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_SimpleList)
					_cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_SimpleList)

					Dim _dal As New Connection
					Dim _command As SqlClient.SqlCommand
					Dim _adapter As New SqlClient.SqlDataAdapter
					Dim _data As New DataTable
					Dim _stopwatch As Long = DateTime.Now.Ticks
					' Records the values this set was loaded with.
					_cache.Parameters = _cache.SQLParameters

					Try

						RENNONOR.ShowDALHourGlass?.Invoke()
						_dal.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

						' set the query to execute & the parameters for the specific query
						_command = New SqlClient.SqlCommand With {.Connection = _dal.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = _cache.QueryTimeout, .CommandText = _cache.ProcName}
						_command.Parameters.AddRange(_cache.SQLParameters.ToArray)

						' load the data (note: if you only need ONE field returned then use _reader instead of _adapter)
						_adapter.SelectCommand = _command
						' BeginLoadData suspends notifications, index upkeep and constraints while
						' Fill runs.
						_data.BeginLoadData()
						_adapter.Fill(_data)
						_data.EndLoadData()

						' truncate if necessary and flag the cache as limited to the maximum rows
						Dim _recordCount As Integer = _data.Rows.Count
						' For example, with MaxRows 500 and 620 rows returned, the first 500 are
						' kept and IsMaxRows is set.
						If _recordCount > _cache.MaxRows Then
							_cache.IsMaxRows = True
							_data = _data.AsEnumerable.Take(_cache.MaxRows).CopyToDataTable
						End If

						' add the fresh data into the cache
						_cache.MasterData = _data
						' Reached only after a successful fill, so a failed load never enters the
						' cache.
						Me.CacheItemList.Add(_cache)

						' finalise the stats
						_cache.Finalise(_ctx, _stopwatch, Nothing, Nothing, Nothing)

					Catch sqlEx As SqlClient.SqlException
						' Failures are recorded on the item instead of being rethrown. The caller
						' finds out through Success.
						_cache.Finalise(_ctx, _stopwatch, Nothing, Nothing, sqlEx)
					Catch ex As Exception
						_cache.Finalise(_ctx, _stopwatch, Nothing, ex, Nothing)
					Finally
						If _dal IsNot Nothing Then _dal.CloseConn()
						_dal.Dispose()
						_adapter.Dispose()
					End Try

					' A failed item is returned unfiltered, and it was never added to the cache.
					If _cache.Success = False Then Return _cache

				End If

				' apply Linq filtering & return the goods!
				If _cache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(_cache)
				' ApplyLinq returns a new item, so the cached rows are not handed to the caller.
				Return _cache.ApplyLinq(IsActive, ProductTypeID)

			Finally
				' Runs on every exit path, including cache hits where the hourglass was never
				' shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class
End Namespace
