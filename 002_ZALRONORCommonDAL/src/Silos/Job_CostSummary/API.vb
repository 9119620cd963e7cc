' Serves job cost summary lookups from an in-memory list of earlier results, falling back to the
' usp_GetJob_CostSummary stored procedure on a miss. Get first drops expired entries. It then
' searches the rest, newest expiry first, for one whose filters match. On a miss it builds a
' CacheItem from the arguments, fills its MasterData from the database, trims it to the configured
' row limit and adds it to CacheItemList. CacheItemList is per-instance state shared by every Get
' call on that instance, and CacheExists queries it by id.
Namespace Silos.Job_CostSummary
    Public Class API

        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Holds this instance's cached results; Get purges expired ones before searching and adds
        ''' each new database result here.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Job_CostSummary"

        ''' <summary>
        ''' True only when exactly one item has the id; Get sets a new item's id to its load time in
        ''' ticks.
        ''' </summary>
        Default Public ReadOnly Property [CacheExists](ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(
                                    Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal JobCompletionDateFrom As Date? = Nothing, Optional ByVal JobCompletionDateTo As Date? = Nothing, Optional ByVal JobStartDateFrom As Date? = Nothing, Optional ByVal JobStartDateTo As Date? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal JobStatusID As Integer? = Nothing) As CacheItem
            ' Starts as an empty item built from the arguments. It stays the result only if no
            ' cached item matches, which Get detects by MasterData still being Nothing.
            Dim result As New CacheItem(JobCompletionDateFrom, JobCompletionDateTo, JobStartDateFrom, JobStartDateTo, ClientID, JobStatusID)
            Dim errorMessage As String = Nothing

            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' ************************************************************
                ' The collection might already contain items 
                ' that have expired. Those items are ignored
                ' and a get results in a cache miss if the
                ' item has expired. So, purge the cache.
                ' ************************************************************
                Dim expiredItem As CacheItem

                ' Takes each item once and puts back only those not yet expired. The count is read
                ' once when the loop starts: with three items of which one has expired, three
                ' takes happen and two items go back. With the default queue order, items taken
                ' from the front return to the end, so each is seen once.
                For n = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' ******************************************************************************************
                ' Now that any expired items have been removed, search the collection
                ' in order of "most freshly prepared result".
                ' ******************************************************************************************
                Dim cachedItem As CacheItem

                ' Newest expiry first means the most recently loaded match wins when several items
                ' match.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated item lacks the rows beyond MaxRows, so it only answers a request
                    ' whose filters are all identical, ClientID included.
                    If cachedItem.IsMaxRows Then
                        If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobCompletionDateFrom, JobCompletionDateFrom) AndAlso
                            ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobCompletionDateTo, JobCompletionDateTo) AndAlso
                            ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobStartDateFrom, JobStartDateFrom) AndAlso
                            ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobStartDateTo, JobStartDateTo) AndAlso
                            ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) AndAlso
                            ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobStatusID, JobStatusID) Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        ' *********************************************************************************************
                        ' Each additional filter presents an opportunity to reject the cache item as a result.
                        ' If the item is not rejected by any filter it is a match and used as a result.
                        ' *********************************************************************************************
                        If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobCompletionDateFrom, JobCompletionDateFrom) Then
                            Continue For
                        End If
                        If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobCompletionDateTo, JobCompletionDateTo) Then
                            Continue For
                        End If
                        If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobStartDateFrom, JobStartDateFrom) Then
                            Continue For
                        End If
                        If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobStartDateTo, JobStartDateTo) Then
                            Continue For
                        End If
                        ' Unlike the other filters, an item loaded without a ClientID matches any
                        ' requested ClientID. For example, an item cached for all clients answers
                        ' a request for ClientID 5, and that ClientID is then passed to ApplyLinq
                        ' at the end. An item loaded with a ClientID still needs an exact match.
                        If (cachedItem.ClientID.HasValue AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID)) Then
                            Continue For
                        End If
                        If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.JobStatusID, JobStatusID) Then
                            Continue For
                        End If

                        result = cachedItem
                        Exit For
                    End If
                Next

                ' No match was found, so the procedure settings are filled in and the data is
                ' loaded from the database.
                If result.MasterData Is Nothing Then
                    ' The load time in ticks becomes the id that CacheExists looks up.
                    result.CacheItemID = Date.Now.Ticks
                    result.ProcName = "usp_GetJob_CostSummary"
                    result.RootName = "Job_CostSummary"
                    result.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    result.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJob_CostSummary)
                    result.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJob_CostSummary)
                    result.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJob_CostSummary)
                    Dim conn As New ZALRONOR.Common.DAL.Framework.Connection()
                    Dim [cmd] As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter()
                    Dim dt As New DataTable()
                    Dim startTime = Date.Now.Ticks

                    ' The parameters come from the item's own filter values through SQLParameters.
                    result.Parameters = result.SQLParameters

                    Try
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        [cmd] = New SqlClient.SqlCommand() With {
                                        .Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = result.QueryTimeout,
                                        .CommandText = result.ProcName}
                        [cmd].Parameters.AddRange(result.SQLParameters.ToArray())
                        da.SelectCommand = [cmd]

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and IsMaxRows is set. When MaxRows is Nothing, the comparison yields
                        ' Nothing, which If treats as False, so nothing is trimmed.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable()
                        End If
                        result.MasterData = dt

                        ' Only a successful fill reaches this line, so failed loads never enter
                        ' the cache.
                        CacheItemList.Add(result)

                        result.Finalise(errorMessage, startTime, Nothing, Nothing, Nothing)
                    Catch ex As SqlClient.SqlException
                        result.Finalise(errorMessage, startTime, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(errorMessage, startTime, Nothing, ex, Nothing)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load is returned as is, skipping the max-rows callback and
                    ' ApplyLinq.
                    If Not result.Success Then
                        Return result
                    End If

                End If
                ' Raised for cached and freshly loaded truncated results alike.
                If result.IsMaxRows Then ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                ' Every successful return, cached or fresh, passes through ApplyLinq with the
                ' requested ClientID.
                Return result.ApplyLinq(ClientID)
            Finally
                ' Hides the hourglass on every exit, including cache hits where it was never
                ' shown.
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
