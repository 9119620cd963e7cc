' Serves quote search results from an in-memory cache of DataTables and runs the
' usp_GetQuote_Search stored procedure only when no cached item fits. Get first purges expired
' entries, then looks for a cached item whose data can cover the request, fetches and caches a new
' one when none fits, and finally hands the caller a filtered copy built by CacheItem.ApplyLinq.
' CacheItemList belongs to the API instance, so cached results live only as long as that instance.
Namespace Silos.Quote_Search
Public Class API

    ''' <summary>
    ''' True only when exactly one cached item carries this ID; IDs are set from DateTime.Now.Ticks
    ''' when an item is fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared by all Get calls on this instance; a BlockingCollection uses a first-in, first-out
    ''' queue by default, so items that are taken and re-added go round in order.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Quote_Search"

    Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal IsActive As Boolean = False, Optional ByVal QuoteID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As CacheItem

        'If Silo specific code found then
        'Add silo specific implementation code within RENNONOR/Overrides/[Get]_vb.vb
        Dim CacheTemp = New CacheItem(DBSearchText, IsActive, QuoteID, ClientID)
        Dim ErrorMsg As String = Nothing

        'Set LastActivityDateTime
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now

        Try
            'Remove Expired items from cache
            If CacheItemList.Any(Function(item) item.ExpiryDateTime <= Date.Now()) Then
                ' Takes each item once from the front and re-adds it only if it has not expired,
                ' so after Count passes only live items remain; if TryTake fails, that pass does
                ' nothing.
                For pass As Integer = 1 To CacheItemList.Count
                    Dim itemTaken As CacheItem = Nothing
                    If CacheItemList.TryTake(itemTaken) AndAlso itemTaken.ExpiryDateTime > Date.Now() Then
                        CacheItemList.Add(itemTaken)
                    End If
                Next
            End If

            'Check if requested item is already available within the cache list
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Items with the latest expiry are tried first. A truncated item (IsMaxRows) holds
                ' only some of the rows, so it is reused only for an identical request. Any other
                ' item is reused when DBSearchText matches and each of IsActive, QuoteID and
                ' ClientID is either unset in the cached item or equal, because ApplyLinq can
                ' narrow the wider data. Example: an item cached for ("abc", False, Nothing,
                ' Nothing) serves ("abc", True, 5, Nothing), and the filter then keeps active rows
                ' with QUOTEID 5.
                If cachedItem.IsMaxRows Then
                    If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.QuoteID, QuoteID) AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                        CacheTemp = cachedItem
                        Exit For
                    End If
                ElseIf Not cachedItem.DBSearchText = DBSearchText Then
                    Continue For
                ElseIf cachedItem.IsActive AndAlso Not cachedItem.IsActive = IsActive Then
                    Continue For
                ElseIf cachedItem.QuoteID.HasValue AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.QuoteID, QuoteID) Then
                    Continue For
                ElseIf cachedItem.ClientID.HasValue AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                    Continue For
                Else
                    CacheTemp = cachedItem
                    Exit For
                End If
            Next

            'Data not in cache so retrieve from the SQL database
            If CacheTemp.MasterData Is Nothing Then
                CacheTemp.CacheItemID = System.DateTime.Now.Ticks 'set unique ID for cache item
                CacheTemp.ProcName = "usp_GetQuote_Search"
                CacheTemp.RootName = "Quote_Search"
                CacheTemp.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                CacheTemp.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuote_Search)
                CacheTemp.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuote_Search)
                CacheTemp.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuote_Search)
                Dim sqlConnection As New DAL.Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim resultTable As New DataTable
                Dim StartTime As Long = System.DateTime.Now.Ticks
                CacheTemp.Parameters = CacheTemp.SQLParameters
                Try
                    'display the Hour Glass
                    ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlCommand = New SqlClient.SqlCommand With {
                       .Connection = sqlConnection.Conn,
                       .CommandType = CommandType.StoredProcedure,
                       .CommandTimeout = CacheTemp.QueryTimeout,
                       .CommandText = CacheTemp.ProcName
                        }
                    sqlCommand.Parameters.AddRange(CacheTemp.SQLParameters.ToArray)
                    adapter.SelectCommand = sqlCommand
                    resultTable.BeginLoadData()
                    adapter.Fill(resultTable)
                    resultTable.EndLoadData()
                    'Check the MaxRows
                    Dim rowCount As Integer = resultTable.Rows.Count
                    ' Rows beyond MaxRows are dropped and the item is flagged. With MaxRows 500
                    ' and 520 rows returned, the first 500 are kept. If MaxRows is Nothing, the
                    ' comparison gives Nothing, which counts as False, so nothing is cut.
                    If rowCount > CacheTemp.MaxRows Then
                        CacheTemp.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(CacheTemp.MaxRows.Value).CopyToDataTable
                    End If
                    CacheTemp.MasterData = resultTable 'add data
                    ' Only a fill that completed reaches this line, so a fetch that throws is
                    ' never cached.
                    CacheItemList.Add(CacheTemp) 'add item to the cache

                    CacheTemp.Finalise(ErrorMsg, StartTime, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    'database level exceptions e.g. timeout expired
                    CacheTemp.Finalise(ErrorMsg, StartTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    'other exceptions
                    CacheTemp.Finalise(ErrorMsg, StartTime, Nothing, ex, Nothing)
                Finally
                    sqlConnection?.CloseConn()
                    sqlConnection.Dispose()
                    adapter.Dispose()
                End Try

                ' On failure the raw item is returned without ApplyLinq, holding whatever state
                ' Finalise recorded.
                If Not CacheTemp.Success Then
                    Return CacheTemp
                End If
            End If

            If CacheTemp.IsMaxRows Then
                ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheTemp)
            End If

            ' Filtering builds a new CacheItem with its own DataTable, so callers get only the
            ' rows for their filters and never the cached table itself.
            Return CacheTemp.ApplyLinq(IsActive, QuoteID, ClientID)
        Finally
            ' Runs on every exit, including cache hits, where the hour glass was never shown.
            ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke() 'hide the Hour Glass
        End Try
        'End of silo specific code
    End Function

End Class
End Namespace
