Imports System.Linq.Expressions
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Framework.AppDBCredentials
Imports ZALRONOR.Common.Helpers
Imports System.ComponentModel

Namespace Silos.DBUser_ByUserName
Public Class API

#Region " Properties & Constructor "

	Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
	''' <summary>
	''' Cache shared by every Get call on this API instance; Get both drops expired items from it
	''' and adds newly fetched items to it.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "DBUser_ByUserName"

	''' <summary>
	''' Check to see if an item exists in the cache
	''' </summary>
	''' <param name="id">The CacheItemID</param>
	''' <returns>True if it exists otherwise False</returns>
	Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' Only an ID held by exactly one item counts; an ID held by two items gives False, and
			' so does one held by none.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	''' <param name="appDbCredentials">The database credentials</param>
	Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
#End Region

#Region " Public Read Methods "

	''' <summary>
	''' Returns a CacheItem from the cache if it exists, otherwise retrieves the CacheItem from the DB, caches it then returns it
	''' </summary>
	''' <returns>The CacheItem</returns>
	Public Function [Get](Optional ByVal CompositeUserName As String = Nothing) As CacheItem

		' Starts as an empty item keyed by the requested name; if no cached item matches, this
		' item is filled from the database and cached.
		Dim foundItem As New CacheItem(CompositeUserName)
		Dim currentProcName As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now
		Try
			' Takes each item out once and puts back only those whose ExpiryDateTime is still
			' ahead. For example, with three items of which one has expired, the loop runs three
			' times and two items are added back.
			For remaining As Integer = CacheItemList.Count To 1 Step -1
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Newest expiry first, so when several cached items match, the most recently cached
			' one is returned.
			For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				' Items cut off at MaxRows are matched through GeneralHelpers.ExactMatch, while
				' the rest use VB string equality, which treats Nothing and an empty string as
				' equal.
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.CompositeUserName, CompositeUserName) Then
						foundItem = item
						Exit For
					End If
				Else
					If item.CompositeUserName = CompositeUserName Then
						foundItem = item
						Exit For
					End If
				End If
			Next

			' Items are cached only after MasterData is set, so a null MasterData here means no
			' cached item matched.
			If foundItem.MasterData Is Nothing Then

				' Uses the current tick count as the item ID, which is what the CacheExists lookup
				' compares against.
				foundItem.CacheItemID = Date.Now.Ticks
				foundItem.ProcName = "usp_Permissions_GetDBUser_ByUserName"
				foundItem.RootName = "DBUser_ByUserName"
				foundItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
				foundItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)
                foundItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)
                foundItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)

                Dim cnn As New ZALRONOR.Common.DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                ' Kept on the item apart from the command's list, because SQLParameters builds new
                ' parameter objects on each read.
                foundItem.Parameters = foundItem.SQLParameters
                Try
                    ' Shown here but hidden only in the outer Finally, so the hourglass is cleared
                    ' on every return path.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlClient.SqlCommand With {
                                    .Connection = cnn.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = foundItem.QueryTimeout,
                                    .CommandText = foundItem.ProcName
                                    }
                    cmd.Parameters.AddRange(foundItem.SQLParameters.ToArray())
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' If MaxRows is Nothing, the comparison yields Nothing, which If treats as
                    ' False. For example, with MaxRows 100 and 150 rows returned, IsMaxRows is set
                    ' and only the first 100 rows are kept.
                    If dt.Rows.Count > foundItem.MaxRows Then
                        foundItem.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(foundItem.MaxRows.Value).CopyToDataTable
                    End If
                    foundItem.MasterData = dt
                    ' Cached only after a successful fill; when an exception is thrown nothing is
                    ' added, so the next call queries the database again.
                    CacheItemList.Add(foundItem)
                    ' Passing startTicks makes the timing include opening the connection as well
                    ' as the query.
                    foundItem.Finalise(currentProcName, startTicks, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    foundItem.Finalise(currentProcName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    foundItem.Finalise(currentProcName, startTicks, Nothing, ex, Nothing)
                Finally
                    If cnn IsNot Nothing Then cnn.CloseConn()
                    cnn.Dispose()
                    da.Dispose()
                End Try

                ' A failed item is returned straight away and the max-rows handler is skipped.
                If Not foundItem.Success Then
                    Return foundItem
                End If
            End If

            ' IsMaxRows stays set on the cached item, so this handler fires again every time a
            ' truncated item is served from the cache.
            If foundItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(foundItem)
            Return foundItem
        Finally

            RENNONOR.HideDALHourGlass?.Invoke()
		End Try

    End Function

#End Region

End Class
End Namespace
