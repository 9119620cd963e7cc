' Reads the quote-item report rows for a QuoteID through a stored procedure and caches the results
' in memory; there are no write methods. Get drops expired cache entries and reuses the cached
' entry with the latest expiry whose QuoteID matches. On a miss it loads the rows, caps them at
' the configured maximum, caches them and records the outcome through Finalise.
' QuoteItem.CacheExpiry empties the list whenever a quote item is saved or deleted.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.QuoteItem_Report

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "QuoteItem_Report"

    ''' <summary>
    ''' Returns False when the ID is absent and also when it appears more than once.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal QuoteID As Integer? = Nothing) As CacheItem
        Dim ret As New CacheItem(QuoteID)
        Dim sessionID As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            '-- expire
            For i As Integer = 1 To CacheItemList.Count
                ' Each entry counted at the start is taken once and added back only if it has not
                ' yet expired.
                Dim ci As CacheItem = Nothing
                If CacheItemList.TryTake(ci) AndAlso ci.ExpiryDateTime > Date.Now Then
                    CacheItemList.Add(ci)
                End If
            Next

            '-- find
            For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If ci.IsMaxRows Then
                    If ci.QuoteID.ExactMatch(QuoteID) Then
                        ret = ci
                        Exit For
                    End If
                Else
                    If ci.QuoteID.ExactMatch(QuoteID) Then
                        ret = ci
                        Exit For
                    End If
                End If
            Next

            '-- load
            If ret.MasterData Is Nothing Then
                ' No cached entry was taken here, so a tick-based ID is assigned and the settings
                ' for usp_GetQuoteItem_Report are loaded.
                ret.CacheItemID = Date.Now.Ticks
                ret.ProcName = "usp_GetQuoteItem_Report"
                ret.RootName = "QuoteItem_Report"
                ret.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuoteItem_Report)
                ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuoteItem_Report)
                ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuoteItem_Report)

                Dim conn As New Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sdAdap As New SqlClient.SqlDataAdapter
                Dim sdTable As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                ret.Parameters = ret.SQLParameters
                Try
                    ' The hourglass is shown only on a miss; the outer Finally hides it on every
                    ' call.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ret.QueryTimeout,
                        .CommandText = ret.ProcName
                    }
                    sqlCmd.Parameters.AddRange(ret.SQLParameters.ToArray)

                    sdAdap.SelectCommand = sqlCmd
                    sdTable.BeginLoadData()
                    sdAdap.Fill(sdTable)
                    sdTable.EndLoadData()

                    Dim dtRowsCount = sdTable.Rows.Count
                    ' Rows above MaxRows are dropped: 1,200 rows with MaxRows 1,000 keeps the
                    ' first 1,000 and sets IsMaxRows. A Nothing MaxRows cuts nothing, because the
                    ' comparison yields Nothing, which If treats as False.
                    If dtRowsCount > ret.MaxRows Then
                        ret.IsMaxRows = True
                        sdTable = sdTable.AsEnumerable().Take(ret.MaxRows.Value).CopyToDataTable()
                    End If

                    ret.MasterData = sdTable
                    ' Only successful loads reach the cache. Exceptions are recorded through
                    ' Finalise and are not rethrown.
                    CacheItemList.Add(ret)
                    ret.Finalise(sessionID, startTicks, Nothing, Nothing, Nothing)
                Catch sqlEx As SqlClient.SqlException
                    ret.Finalise(sessionID, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    ret.Finalise(sessionID, startTicks, Nothing, ex, Nothing)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    sdAdap.Dispose()
                End Try

                ' A failure returns before the max-rows handler. For hits, that handler runs every
                ' time a truncated entry is served.
                If Not ret.Success Then
                    Return ret
                End If
            End If

            If ret.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
            End If

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        Return ret
    End Function

End Class

End Namespace
