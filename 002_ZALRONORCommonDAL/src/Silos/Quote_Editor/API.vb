' Returns quote rows for an optional QuoteID, either from an in-memory cache or by running the
' usp_GetQuote_Editor stored procedure. Get first removes expired entries and then looks for a
' live match. On a miss it fills a new item, trims it to the row limit, caches it and passes
' timing and any exception to Finalise. Hourglass callbacks wrap the call, and another callback
' receives items whose rows were trimmed.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Namespace Silos.Quote_Editor
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Every Get call on this instance shares this cache. Created without a backing collection, it
    ''' behaves as a first-in, first-out queue, so the expiry sweep visits each item once.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Quote_Editor"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id; no match and a duplicate id both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional QuoteID As Integer? = Nothing) As CacheItem

        Dim outItem As CacheItem = New CacheItem(QuoteID)
        Dim rootTrace As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try
            ' The loop bound is read once, so each starting item is taken once and put back only
            ' if its expiry is still in the future.
            For i As Integer = 1 To CacheItemList.Count
                Dim outVal As CacheItem = Nothing
                If Not CacheItemList.TryTake(outVal) Then Exit For
                If outVal.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(outVal)
            Next
            ' The latest expiry is checked first, so the newest entry with a matching QuoteID
            ' wins, whether or not its rows were trimmed.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                If (item.IsMaxRows) Then
                    If (item.QuoteID.ExactMatch(QuoteID)) Then
                        ' Full cache is good
                        outItem = item
                        Exit For
                    End If
                Else
                    If (item.QuoteID.ExactMatch(QuoteID)) Then
                        outItem = item
                        Exit For
                    End If
                End If
            Next

            If (IsNothing(outItem.MasterData)) Then
                outItem.CacheItemID = DateTime.Now.Ticks
                outItem.ProcName = "usp_GetQuote_Editor"
                outItem.RootName = "Quote_Editor"
                outItem.PerformanceLogThreshold = DataLayer.PerformanceLogThreshold
                outItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuote_Editor)
                outItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuote_Editor)
                outItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuote_Editor)
                Dim dc As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim sw = DateTime.Now.Ticks
                ' Each read of SQLParameters builds new SqlParameter objects, so the command gets
                ' instances separate from those kept in Parameters. One SqlParameter cannot sit in
                ' two commands' collections.
                outItem.Parameters = outItem.SQLParameters

                Try
                    ShowDALHourGlass?.Invoke()
                    dc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlCommand With {.Connection = dc.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = outItem.QueryTimeout, .CommandText = outItem.ProcName}
                    cmd.Parameters.AddRange(outItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                    ' only the first 500 rows are kept.
                    If (dt.Rows.Count > outItem.MaxRows) Then
                        outItem.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(outItem.MaxRows).CopyToDataTable
                    End If
                    outItem.MasterData = dt
                    CacheItemList.Add(outItem)
                    outItem.Finalise(rootTrace, sw, Nothing, Nothing, Nothing)
                Catch sqlex As SqlException
                    outItem.Finalise(rootTrace, sw, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    outItem.Finalise(rootTrace, sw, Nothing, ex, Nothing)
                Finally
                    If Not IsNothing(dc) Then dc.CloseConn()
                    dc.Dispose()
                    da.Dispose()
                End Try

                ' A failed load returns here, so the max-rows callback is skipped.
                If Not outItem.Success Then Return outItem
            End If
            If outItem.IsMaxRows Then
                HandleDALIsMaxRows?.Invoke(outItem)
            End If
            Return outItem
        Finally
            ' Runs on every exit, including cache hits where the show callback never ran.
            HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
