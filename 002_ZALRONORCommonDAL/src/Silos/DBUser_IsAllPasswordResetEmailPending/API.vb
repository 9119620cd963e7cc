' Reads a parameterless stored procedure into a DataTable and caches the result in memory. Get
' first removes expired items from CacheItemList and takes the remaining item that expires last.
' It queries the database only when no item with MasterData is found. A fresh table is cut to
' MaxRows, stored on a new CacheItem and added to the list, so later calls reuse it until it
' expires. CacheExpiry in the delete-not-verified process clears this list, which forces the next
' Get to read again.
Namespace Silos.DBUser_IsAllPasswordResetEmailPending
    Public Class API

#Region " Per DB variables"
        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
#End Region

#Region "Per API variables"
        ''' <summary>
        ''' BlockingCollection gives the TryTake and Add calls that Get uses to drop expired items.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_IsAllPasswordResetEmailPending"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only for exactly one matching ID; zero matches or duplicates give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

        ''' <summary>
        ''' Read DBUser_IsAllPasswordResetEmailPending from database
        ''' </summary>
        ''' <returns>CacheItem with SearchResults</returns>
        ''' <remarks>Result can be accessed through CacheItem.MasterData</remarks>
        Public Function [Get]() As CacheItem
            ' A new item has no MasterData, which forces a database read unless a cached item
            ' replaces it.
            Dim cacheRes As New CacheItem

#Region " Declarations "
            Dim err As String = Nothing

#End Region

            With cacheRes
                .ProcName = "usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending"
                .RootName = "DBUser_IsAllPasswordResetEmailPending"
                .RootDisplayName = "DBUser_IsAllPasswordResetEmailPending"
            End With

            'So we can track when the response to the User is complete.
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            ' This Try/Finally makes sure HideDALHourGlass runs on every return, including the
            ' early return after a failure.
            Try

                'This would give us the latest CacheItem which is not Expired (if any not expired at all). The MasterData could be filled in or it could be Nothing (if Process or Insert proc was called before)
                For n = 1 To CacheItemList.Count
                    'Remove Expired Cache regardless
                    Dim cacheExpiredItem As CacheItem = Nothing
                    ' The loop bound is evaluated once, so each existing item is taken once and
                    ' added back only if it has not expired. For example, three items with one
                    ' expired give three takes and two adds, leaving two items.
                    If CacheItemList.TryTake(cacheExpiredItem) AndAlso cacheExpiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(cacheExpiredItem)
                Next

                ' Descending order by expiry picks the item that expires last; Exit For stops
                ' after the first one.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    cacheRes = item
                    Exit For
                Next

                'If there are no not-expired CacheItems then initialise a new one.
                If cacheRes.MasterData Is Nothing Then
                    'This would initialise a new CacheItem, not filled in, always once the Cache has expired.
                    With cacheRes
                        ' The ID comes from the current ticks, so later items get larger IDs.
                        ' Timeout, expiry minutes and row limit all come from the data layer's
                        ' lookups for the same key.
                        .CacheItemID = Date.Now.Ticks
                        .QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21101)
                        .CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(21101)
                        .MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(21101)
                    End With

                    Dim conn As New ZALRONOR.Common.DAL.Framework.Connection
                    Dim comm As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim timeStamp As Long = Date.Now.Ticks

                    ' SQL parameter injection point
                    cacheRes.Parameters = cacheRes.SQLParameters
                    Try
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        comm = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheRes.QueryTimeout,
                        .CommandText = cacheRes.ProcName
                    }
                        comm.Parameters.AddRange(cacheRes.SQLParameters.ToArray)
                        da.SelectCommand = comm

                        ' BeginLoadData turns off notifications, index maintenance and constraints
                        ' while Fill loads rows; EndLoadData turns them back on.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count
                        ' With 1200 rows and MaxRows 1000, IsMaxRows becomes True and only the
                        ' first 1000 rows are kept. If MaxRows is Nothing, the comparison is not
                        ' True, so nothing is trimmed.
                        If rowCount > cacheRes.MaxRows Then
                            cacheRes.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheRes.MaxRows.Value).CopyToDataTable
                        End If

                        cacheRes.MasterData = dt
                        ' The item is added before Finalise. If an exception occurs earlier,
                        ' nothing is added and the list is unchanged.
                        CacheItemList.Add(cacheRes)

                        cacheRes.Finalise(err, timeStamp, Nothing, Nothing, Nothing)
                    Catch sqlEx As SqlClient.SqlException
                        cacheRes.Finalise(err, timeStamp, Nothing, Nothing, sqlEx)
                    Catch ex As Exception
                        cacheRes.Finalise(err, timeStamp, Nothing, ex, Nothing)
                    Finally
                        ' The connection is closed and disposed whether the read succeeded or
                        ' failed.
                        If Not conn Is Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed read returns at once, so the max-rows handler is skipped and the
                    ' failure is not cached.
                    If Not cacheRes.Success Then
                        Return cacheRes
                    End If

                End If

                ' Runs for a cached item as well as a fresh one, so the handler fires on each Get
                ' while a trimmed result stays cached.
                If cacheRes.IsMaxRows Then
                    ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheRes)
                End If

                Return cacheRes

            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

    End Class
End Namespace
