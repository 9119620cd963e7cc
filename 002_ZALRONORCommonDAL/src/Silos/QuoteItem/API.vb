' Reads, saves and deletes quote items through stored procedures, and keeps read results in an
' in-memory cache. Get first drops expired entries, then reuses the cached entry with the latest
' expiry whose QuoteID matches. Only on a miss does it run the read procedure, cap the rows at the
' configured maximum and cache the result. Save and Delete run their procedures directly, and
' afterwards they clear every quote-related cache through CacheExpiry, whatever the outcome, so
' later Get calls reload. Every public call stamps RENNONOR.LastActivityDateTime, and every
' database outcome is recorded through Finalise on the returned object, with exceptions captured
' there rather than rethrown.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.QuoteItem

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cached read results for this silo. CacheExpiry empties this list through
    ''' RENNONOR.DataLayer.QuoteItem after any quote-item save or delete.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "QuoteItem"

    ''' <summary>
    ''' True only when exactly one cached entry carries this CacheItemID, so no match and a
    ''' duplicate ID both give False.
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
        ' sessionID stays Nothing and is passed unchanged to every Finalise call.
        Dim sessionID As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            '-- expire
            For n = 1 To CacheItemList.Count
                ' The loop runs once per entry counted at the start. Each pass takes one entry and
                ' adds it back only if its expiry is still in the future, so expired entries just
                ' drop out. With the default queue backing, each entry is checked once when no
                ' other thread changes the list meanwhile.
                Dim ci As CacheItem = Nothing
                If CacheItemList.TryTake(ci) AndAlso ci.ExpiryDateTime > Date.Now Then CacheItemList.Add(ci)
            Next

            '-- find
            For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Entries are visited latest expiry first, so when several cached loads match the
                ' same QuoteID, the one with the latest expiry is reused.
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
                ' Reaching here means no cached entry was taken, because entries join the cache
                ' only after MasterData is assigned. The tick stamp becomes the ID that
                ' CacheExists looks up.
                ret.CacheItemID = Date.Now.Ticks
                ret.ProcName = "usp_GetQuoteItem"
                ret.RootName = "QuoteItem"
                ret.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ' Timeout, expiry minutes and row cap all come from per-procedure settings keyed
                ' by the same enum value.
                ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuoteItem)
                ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuoteItem)
                ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuoteItem)

                Dim conn As New Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sdAdap As New SqlClient.SqlDataAdapter
                Dim sdTable As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                ' SQLParameters builds a new list on each read, so Parameters and the command
                ' below hold separate parameter objects. A SqlParameter can belong to only one
                ' command's collection at a time.
                ret.Parameters = ret.SQLParameters
                Try
                    ' Shown only on a cache miss. The matching hide runs in the outer Finally on
                    ' every call, cache hits included.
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
                    ' With MaxRows 500 and 620 rows returned, only the first 500 rows are kept and
                    ' IsMaxRows is set. A Nothing MaxRows makes the comparison Nothing, which If
                    ' treats as False, so no rows are cut.
                    If dtRowsCount > ret.MaxRows Then
                        ret.IsMaxRows = True
                        sdTable = sdTable.AsEnumerable().Take(ret.MaxRows.Value).CopyToDataTable()
                    End If

                    ret.MasterData = sdTable
                    ' Caching happens only after a successful fill, so a failed load is never
                    ' stored and the next call runs the procedure again.
                    CacheItemList.Add(ret)
                    ret.Finalise(sessionID, startTicks, Nothing, Nothing, Nothing)
                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments. Nothing is
                    ' rethrown, so callers must check Success.
                    ret.Finalise(sessionID, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    ret.Finalise(sessionID, startTicks, Nothing, ex, Nothing)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    sdAdap.Dispose()
                End Try

                ' A failed load returns at once, skipping the max-rows handler; the outer Finally
                ' still hides the hourglass.
                If Not ret.Success Then
                    Return ret
                End If
            End If

            If ret.IsMaxRows Then
                ' This also runs for cache hits, so a truncated entry triggers the handler every
                ' time it is served.
                RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
            End If

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' QuoteItemID is sent in and read back, so the procedure can hand back the key of the row it
    ''' saved; ReturnValue carries that key to the caller.
    ''' </summary>
    Public Function Save(ByVal ItemTypeID As Integer?, ByVal Notes As String, ByVal QuoteID As Integer?, ByVal QuoteItemID As Integer?) As ProcResult
        Dim procParams As New List(Of SqlClient.SqlParameter)
        Dim sessionID As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            '-- params
            procParams.Add(Helpers.ParameterHelper.CreateParameter("ItemTypeID", SqlDbType.Int, ParameterDirection.Input, ItemTypeID))
            procParams.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            procParams.Add(Helpers.ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))
            procParams.Add(Helpers.ParameterHelper.CreateParameter("QuoteItemID", SqlDbType.Int, ParameterDirection.InputOutput, QuoteItemID))

            '-- proc call
            Dim ret As New ProcResult With {
                    .ProcName = "usp_SaveQuoteItem",
                    .RootName = "QuoteItem",
                    .Parameters = procParams,
                    .ProcType = Constants.Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim sqlCmd As SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks

            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                sqlCmd = New SqlClient.SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveQuoteItem),
                    .CommandText = ret.ProcName
                }
                sqlCmd.Parameters.AddRange(procParams.ToArray)
                sqlCmd.ExecuteNonQuery()

                ' A missing key becomes an ordinary exception, so it is recorded through the
                ' general Finalise branch like any other failure. The lookup uses the @-prefixed
                ' name.
                If sqlCmd.Parameters("@QuoteItemID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for QuoteItemID")
                End If
                ret.ReturnValue = CType(sqlCmd.Parameters("@QuoteItemID").Value, Integer?)
                ret.Finalise(sessionID, startTicks, Nothing, Nothing, Nothing)
            Catch sqlEx As SqlClient.SqlException
                ret.Finalise(sessionID, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                ret.Finalise(sessionID, startTicks, Nothing, ex, Nothing)
            Finally
                ' Related caches are cleared whether the save succeeded or failed, before the
                ' connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return ret
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as Save, with QuoteItemID as the only input and no value read back.
    ''' </summary>
    Public Function Delete(ByVal QuoteItemID As Integer?) As ProcResult
        Dim procParams As New List(Of SqlClient.SqlParameter)
        Dim sessionID As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            '-- params
            procParams.Add(Helpers.ParameterHelper.CreateParameter("QuoteItemID", SqlDbType.Int, ParameterDirection.Input, QuoteItemID))

            '-- proc call
            Dim ret As New ProcResult With {
                    .ProcName = "usp_DeleteQuoteItem",
                    .RootName = "QuoteItem",
                    .Parameters = procParams,
                    .ProcType = Constants.Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim sqlCmd As SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks

            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                sqlCmd = New SqlClient.SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteQuoteItem),
                    .CommandText = ret.ProcName
                }
                sqlCmd.Parameters.AddRange(procParams.ToArray)
                sqlCmd.ExecuteNonQuery()

                ret.Finalise(sessionID, startTicks, Nothing, Nothing, Nothing)
            Catch sqlEx As SqlClient.SqlException
                ret.Finalise(sessionID, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                ret.Finalise(sessionID, startTicks, Nothing, ex, Nothing)
            Finally
                ' As in Save, the caches are cleared on every outcome, success or failure.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return ret
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
