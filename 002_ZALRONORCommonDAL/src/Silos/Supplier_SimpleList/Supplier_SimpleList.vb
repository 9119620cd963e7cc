' Caches the simple supplier list from usp_GetSupplier_SimpleList per API instance, keyed only by
' IsActive. Get purges expired entries, reuses a cached result when it can answer the request, and
' otherwise loads, caps and caches a fresh table. The chosen item is passed through ApplyLinq, so
' callers get a new table filtered by IsActive rather than the cached one.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Reflection
Imports ZALRONOR.Common.Helpers

Namespace Silos.Supplier_SimpleList
Partial Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Each API object has its own cache, and the BlockingCollection lets concurrent Get calls take
	''' and re-add items safely during purging.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Supplier_SimpleList"

	''' <summary>
	''' Duplicate ids make this False, just as a missing id does.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional IsActive As Boolean = False) As CacheItem
		Dim cacheItem As New CacheItem(IsActive)
		Dim dataHash As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try 'to manage the hourglass
			'delete expired entries
			For n = 1 To CacheItemList.Count
				Dim obsoleteitem As CacheItem = Nothing
				' The count is fixed at the start, so each entry is taken once, and an expired
				' entry is simply not put back.
				If CacheItemList.TryTake(obsoleteitem) AndAlso obsoleteitem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(obsoleteitem)
			Next
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				' A capped item answers only an identical IsActive. An uncapped item fetched with
				' IsActive False holds every row and can answer either value, while one fetched
				' with True answers only True.
				If item.IsMaxRows = True Then
					'check all fields in index against parameters
					If ExactMatch(item.IsActive, IsActive) = True Then
						'exact cached version available (all fields match)
						cacheItem = item
						Exit For
					End If
				Else
					'check only fields in index against parameters
					If item.IsActive = True AndAlso item.IsActive <> IsActive Then Continue For
					'cached version with enough rows is available
					cacheItem = item
					Exit For
				End If
			Next
			' A new CacheItem has no MasterData, so Nothing here means the search found no
			' reusable entry.
			If cacheItem.MasterData Is Nothing Then 'need to get it

				cacheItem.CacheItemID = DateTime.Now.Ticks

				cacheItem.ProcName = "usp_GetSupplier_SimpleList"

				cacheItem.RootName = "Supplier_SimpleList"

				cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplier_SimpleList)

				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplier_SimpleList)

				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplier_SimpleList)

				Dim db As New Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter()
				Dim dt As New DataTable
				Dim startTime As Long = DateTime.Now.Ticks
				cacheItem.Parameters = cacheItem.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()
					db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					cmd = New SqlCommand With {
						.Connection = db.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cacheItem.QueryTimeout,
						.CommandText = cacheItem.ProcName
					}
					cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()
					Dim rowCount = dt.Rows.Count
					' For example, with MaxRows 200 and 350 rows returned, IsMaxRows is set and
					' only the first 200 rows are kept, so later requests need an exact IsActive
					' match.
					If rowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
					End If
					cacheItem.MasterData = dt
					CacheItemList.Add(cacheItem)
					cacheItem.Finalise(dataHash, startTime)

				Catch ex As SqlException
					cacheItem.Finalise(dataHash, startTime, ,, ex)
				Catch ex As Exception
					cacheItem.Finalise(dataHash, startTime, , ex)
				Finally
					db.CloseConn()
					db.Dispose()
					da.Dispose()
				End Try

				' A failed load returns the item as is, with no table and no filtering.
				If Not cacheItem.Success Then
					Return cacheItem
				End If

			End If

			If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

			' Every branch of ApplyLinq builds a new DataTable, so callers cannot change the
			' cached rows.
			Return cacheItem.ApplyLinq(IsActive)

		Finally 'to manage the hourglass
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class

Public Class CacheExpiry

End Class
Partial Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property IsActive As Boolean

	Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
		Dim listparams As New List(Of SqlParameter)
			listparams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
			Return listparams
		End Get
	End Property

	''' <summary>
	''' This list always holds the IsActive parameter, so the check in ApplyLinq finds it non-empty.
	''' </summary>
	Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
		Dim listparams As New List(Of SqlParameter)
			listparams.AddRange(Me.SQLParameters)
			Return listparams
		End Get
	End Property

	Public Sub New() : End Sub

	Public Sub New(IsActive As Boolean)
		Me.IsActive = IsActive
	End Sub

	Public Overloads Function ApplyLinq(IsActive As Boolean) As CacheItem
		' The cached IsActive is replaced by the requested one, so the returned item describes the
		' caller's filter.
		Dim filteredCacheItem As New CacheItem(Me.IsActive) With {
			.IsActive = IsActive,
			.CacheItemID = Me.CacheItemID,
			.CacheExpiryMins = Me.CacheExpiryMins,
			.ExpiryDateTime = Me.ExpiryDateTime,
			.ProcName = Me.ProcName,
			.RootName = Me.RootName
		}

		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			Dim rows As IEnumerable(Of DataRow)
			Try
				' A requested IsActive of True keeps only rows whose ISACTIVE column is true,
				' while False keeps every row.
				rows = From row In MasterData
					Where (Not filteredCacheItem.IsActive OrElse
					(filteredCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
					Select row
			Catch e As Exception
				Throw New Exception("Linq filtering exception for Supplier_SimpleList", e)
			End Try
			' An empty match cannot go through CopyToDataTable, so Clone supplies the columns with
			' no rows.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				filteredCacheItem.MasterData = rows.CopyToDataTable()
			Else
				filteredCacheItem.MasterData = MasterData.Clone
			End If
		Else
			filteredCacheItem.MasterData = MasterData.Copy()
		End If
		Return filteredCacheItem
	End Function

End Class
''' <summary>
''' This holds the result column names, and ApplyLinq reads ISACTIVE by this name.
''' </summary>
Public Module Fields
	Public ISACTIVE As String = "ISACTIVE"
	Public SUPPLIERID As String = "SUPPLIERID"
	Public SUPPLIERNAME As String = "SUPPLIERNAME"
End Module
End Namespace
