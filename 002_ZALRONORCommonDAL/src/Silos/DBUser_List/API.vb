' Caches the rows of a database-user list stored procedure in memory, one cache item per set of
' filter arguments, for each API instance. Get first drops expired items. It then looks for a
' cached item that can serve the request. On a miss it runs the procedure, stores the rows and
' finalises the item with timing and error details. Whatever item it settles on is narrowed by
' ApplyLinq before it is returned. The show and hide hourglass callbacks bracket the whole call.
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_List
    Public Class API
        ''' <summary>
        ''' Used only to open the connection when Get must query the database.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' A BlockingCollection allows concurrent TryTake and Add from callers sharing this
        ''' instance. With no backing collection given, it is FIFO.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_List"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so an ID held by two items also
        ''' yields False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Gets the Get List of DBUser.
        ''' </summary>
        ''' <returns>A respository object.</returns>
        Public Function [Get](Optional DBSearchText As String = Nothing,
            Optional IsActive As Boolean = Nothing,
            Optional IsNotSystem As Boolean = Nothing,
            Optional UserRoleID As Integer? = Nothing,
            Optional IsWindowsUser As Boolean = Nothing,
            Optional IsValid As Boolean = Nothing) As CacheItem

            'Some field that uniquely identifies the user requesting the data. For example: Username, UserId, Location Name.
            'In most cases the calling layer (busines layer) will make this value. 
            'This helps the DAC perform queries to find old cached items for deletion and reuse.
            Dim callingLayerUserId As String = Nothing

            'Define parameters for the stored proc
            Dim result As New CacheItem(DBSearchText, IsActive, IsNotSystem, UserRoleID, IsWindowsUser, IsValid)

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                'Expire old cache items
                Dim oldCacheItem As CacheItem
                ' Runs once per item counted at the start. Each item is taken from the front and
                ' added back only if it is still unexpired, so expired items fall out. For
                ' example, with three items of which one has expired, two remain in the same
                ' order.
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(oldCacheItem) AndAlso oldCacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(oldCacheItem)
                Next

                'Look for a 'max rows' cache that will meet the needs of the caller
                Dim cachedItem As CacheItem
                ' Ordering by expiry, newest first, means the most recently fetched suitable item
                ' wins.
                For Each cachedItem In (From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending)
                    If cachedItem.IsMaxRows Then
                        ' A truncated item lacks the rows past MaxRows, so it is reused only when
                        ' all six filters match exactly.
                        If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
                            GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) AndAlso
                            GeneralHelpers.ExactMatch(cachedItem.IsNotSystem, IsNotSystem) AndAlso
                            GeneralHelpers.ExactMatch(cachedItem.UserRoleID, UserRoleID) AndAlso
                            GeneralHelpers.ExactMatch(cachedItem.IsWindowsUser, IsWindowsUser) AndAlso
                            GeneralHelpers.ExactMatch(cachedItem.IsValid, IsValid) Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        'Best match attempt
                        If cachedItem.DBSearchText <> DBSearchText Then Continue For
                        ' An unfiltered cached item holds a superset of the data. A flag cached as
                        ' False, or a role left as Nothing, therefore accepts any requested value,
                        ' while a flag cached as True must equal the request. For example, cached
                        ' IsActive False serves a request for True, and ApplyLinq then narrows the
                        ' rows. The search text, by contrast, must always be equal.
                        If cachedItem.IsActive AndAlso cachedItem.IsActive <> IsActive Then Continue For
                        If cachedItem.IsNotSystem AndAlso cachedItem.IsNotSystem <> IsNotSystem Then Continue For
                        If cachedItem.UserRoleID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.UserRoleID, UserRoleID) Then Continue For
                        If cachedItem.IsWindowsUser AndAlso cachedItem.IsWindowsUser <> IsWindowsUser Then Continue For
                        If cachedItem.IsValid AndAlso cachedItem.IsValid <> IsValid Then Continue For
                        result = cachedItem
                        Exit For
                    End If
                Next

                ' No match was found, so result is still the new item built from the arguments and
                ' has no data yet.
                If result.MasterData Is Nothing Then
                    'No data cached. Query the DB
                    result.CacheItemID = Date.Now.Ticks
                    result.ProcName = "usp_Permissions_GetDBUser_List"
                    result.RootName = "DBUser_List"
                    result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, expiry and row limit are looked up per procedure.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)

                    Dim cn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = Date.Now.Ticks
                    'VERY IMPORTANT! This creates a new parameter set instance that we populate with this call. This prevents cross-thread corruption.
                    result.Parameters = result.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Get the Database
                        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        'Set up the Command
                        cmd = New SqlClient.SqlCommand With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        'Execute the Proc
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' For example, with MaxRows 500 and 620 rows returned, only the first 500
                        ' are kept and the item is flagged as truncated.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = (dt.AsEnumerable.Take(result.MaxRows.Value)).CopyToDataTable
                        End If
                        result.MasterData = dt

                        ' The item is cached only when the fill succeeds. A failed item is
                        ' finalised but never added.
                        CacheItemList.Add(result)
                        result.Finalise(callingLayerUserId, start, Nothing, Nothing, Nothing)
                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors are passed to Finalise in different argument
                        ' positions.
                        result.Finalise(callingLayerUserId, start, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(callingLayerUserId, start, Nothing, ex, Nothing)
                    Finally
                        ' Runs whether the query succeeds or fails, so the connection and adapter
                        ' are released on every path.
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' When Success is false, the item is returned as is, without ApplyLinq or the
                    ' max-rows callback.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                If result.IsMaxRows Then
                    ' Tells the caller the data is truncated, whether it was just fetched or
                    ' reused from the cache.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                'Apply linq to select the right data from the cache item and return that
                Return result.ApplyLinq(IsActive, IsNotSystem, UserRoleID, IsWindowsUser, IsValid)
            Finally
                ' The outer Finally hides the hourglass on every exit, including the early return
                ' after a failed fetch.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
