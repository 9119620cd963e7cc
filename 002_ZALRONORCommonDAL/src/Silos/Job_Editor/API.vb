' Reads job editor data for one JobID through the usp_GetJob_Editor procedure and keeps the
' results in an in-memory list of CacheItem objects. Get first drops expired entries, then returns
' the matching entry with the latest expiry if there is one. On a miss it sets the item's
' procedure settings, fills a DataTable, trims it to MaxRows, adds the item to the list and
' records the outcome with Finalise. A failed database call comes back as an uncached item whose
' Success is False.
Imports ZALRONOR.Common.Helpers

Namespace Silos.Job_Editor

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region " ===== Cache Related Items ===== "

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Job_Editor"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only for exactly one entry with the ID; a duplicate ID gives False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional JobID As Integer? = Nothing) As CacheItem

            ' Starts as a blank item for this JobID; a cache hit replaces it, and on a miss it is
            ' filled from the database.
            Dim cacheItem = New CacheItem(JobID)
            Dim paramMessageOutput As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Evict Expired Items
                Dim evictCount = CacheItemList.Count
                ' Loops over a count taken up front: each item is taken once and added back only
                ' if its expiry is still ahead. With BlockingCollection's default queue order,
                ' items leave from the front and kept ones return at the back, so of three items
                ' with one expired, two remain.
                For evictIndex = 1 To evictCount
                    Dim cacheItemTaken As CacheItem = Nothing
                    ' Stops early if another thread has already emptied the list.
                    If Not CacheItemList.TryTake(cacheItemTaken) Then Exit For
                    If cacheItemTaken.ExpiryDateTime > Date.Now Then CacheItemList.Add(cacheItemTaken)
                Next

                'Explicitly look for non 'IsMaxRows' cache item first...
                For Each CacheItemCheck In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Both branches accept the first entry whose JobID passes
                    ' GeneralHelpers.ExactMatch, so whatever IsMaxRows is, the match with the
                    ' latest expiry is chosen.
                    If CacheItemCheck.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(CacheItemCheck.JobID, JobID) Then
                            cacheItem = CacheItemCheck
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(CacheItemCheck.JobID, JobID) Then
                            cacheItem = CacheItemCheck
                            Exit For
                        End If
                    End If
                Next

                'Did we find a cache hit ?
                If cacheItem.MasterData Is Nothing Then

                    ' MasterData still being Nothing means no cached entry matched. The current
                    ' time in ticks becomes the new entry's ID, which is what CacheExists searches
                    ' by.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.ProcName = "usp_GetJob_Editor"
                    cacheItem.RootName = "Job_Editor"
                    cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJob_Editor)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJob_Editor)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJob_Editor)

                    Dim conn As New Framework.Connection

                    Dim DataAdapter As New System.Data.SqlClient.SqlDataAdapter
                    Dim ResultsDataTable As New System.Data.DataTable

                    Dim CurrentActionStartTicks = Date.Now.Ticks
                    ' SQLParameters creates new SqlParameter objects on each read, so this set
                    ' stays on the item while the command gets a separate one; a parameter can
                    ' belong to only one SqlParameterCollection.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server,
                                      _appDbCredentials.Database,
                                      _appDbCredentials.UserName,
                                      _appDbCredentials.Password)

                        Dim cmd As New System.Data.SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = System.Data.CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        DataAdapter.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' during Fill, and EndLoadData restores them.
                        ResultsDataTable.BeginLoadData()
                        DataAdapter.Fill(ResultsDataTable)
                        ResultsDataTable.EndLoadData()

                        ' With MaxRows 100 and 120 rows, IsMaxRows becomes True and the first 100
                        ' rows are kept. If MaxRows is Nothing the comparison is not True, so
                        ' nothing is trimmed. With MaxRows 0, CopyToDataTable receives no rows and
                        ' throws, and the general Catch records that.
                        If ResultsDataTable.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            ResultsDataTable = (From row In ResultsDataTable Take cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = ResultsDataTable
                        ' Only a Fill that completed reaches this line, and the entry is cached
                        ' before Finalise records its outcome.
                        CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(paramMessageOutput, CurrentActionStartTicks, Nothing, Nothing, Nothing)

                    Catch sqlex As System.Data.SqlClient.SqlException
                        ' Errors are kept on the item through Finalise instead of being thrown,
                        ' and the item is never added to the list.
                        cacheItem.Finalise(paramMessageOutput, CurrentActionStartTicks, Nothing, Nothing, sqlex)
                    Catch ex As Exception
                        cacheItem.Finalise(paramMessageOutput, CurrentActionStartTicks, Nothing, ex, Nothing)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        DataAdapter.Dispose()
                    End Try

                    'We could not complete the action on the underlying database.
                    If cacheItem.Success = False Then Return cacheItem

                End If

                ' Raised for fresh and cached truncated results alike, and skipped when the
                ' database call failed.
                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                Return cacheItem

            Finally
                ' Runs on every exit, cache hits included.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
