' Serves job option rows from an in-memory cache and saves them through stored procedures. Get
' first removes expired entries from CacheItemList. It then looks for a cached CacheItem whose
' JobID filter covers the request, and only on a miss does it run the fetch procedure, trim the
' result to the row limit and add the new item to the list. Save sends five values as SQL
' parameters, reads the row key back from the JobOptionID output parameter and then calls
' CacheExpiry.ExpireSaveRelatedCache whatever the outcome. Both methods stamp
' RENNONOR.LastActivityDateTime and hide the hourglass in an outer Finally.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient

Namespace Silos.JobOption
    Partial Public Class API

        ''' <summary>
        ''' Holds fetched results that are still eligible for reuse; Get removes expired entries and
        ''' appends new ones, and it appends only on a cache miss.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached item carries this ID, so no match and duplicate
        ''' matches both give False; IDs are DateTime.Now.Ticks values taken at fetch time.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim numResults = (From item In CacheItemList
                                  Where item.CacheItemID = id
                                  Select item).Count()

                Return (numResults = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "JobOption"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' JobID may be Nothing; it is stored in the new item's filter and passed to ApplyLinq
        ''' exactly as given.
        ''' </summary>
        Public Function [Get](Optional JobID As Integer? = Nothing) As CacheItem
            Dim ci As New CacheItem(JobID)
            Dim pk As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                'remove items from cache that have expired
                Dim expired = (From i In CacheItemList Where i.ExpiryDateTime <= Now()).ToList()
                ' Each entry is visited once: it is taken and put back unless it is in the expired
                ' snapshot. With A, B and C where only B has expired, A and C are re-added and B
                ' is dropped.
                For n = 1 To CacheItemList.Count
                    Dim item2 As CacheItem = Nothing
                    If CacheItemList.TryTake(item2) AndAlso Not expired.Contains(item2) Then CacheItemList.Add(item2)
                Next

                'iterate through cache items, order by oldest first
                For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending

                    'check that cache items match criteria (only if parameters are supplied)
                    If item.IsMaxRows Then

                        ' A truncated item holds no rows beyond MaxRows, so it is reused only when
                        ' its JobID passes ExactMatch against the request.
                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                            'yes all parameters match so use it to apply linq to
                            ci = item
                            Exit For
                        End If

                    Else

                        ' An untruncated item cached with no JobID can serve any request, while
                        ' one cached for a specific JobID is skipped unless ExactMatch passes; the
                        ' first eligible item in descending expiry order wins.
                        If Not item.JobID Is Nothing AndAlso Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then Continue For

                        'yep found eligible cache item so use it to apply linq to
                        ci = item
                        Exit For

                    End If

                Next

                'check if we found a cache item
                If ci.MasterData Is Nothing Then

                    ' The Ticks value becomes the ID that CacheExists looks up.
                    ci.CacheItemID = DateTime.Now.Ticks
                    ci.ProcName = "usp_GetJobOption"
                    ci.RootName = "JobOption"

                    ci.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, cache lifetime and row cap all come from the data layer settings
                    ' under the same key.
                    ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(12541)
                    ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(12541)
                    ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(12541)

                    Dim conn As New Connection

                    Dim cmd As SqlCommand = Nothing
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks = DateTime.Now.Ticks

                    ' Keeps the request's parameters on the item; the command below gets its own
                    ' list from a second SQLParameters call, which builds a new list each time.
                    ci.Parameters = ci.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ci.QueryTimeout,
                            .CommandText = ci.ProcName
                        }

                        cmd.Parameters.AddRange(ci.SQLParameters.ToArray())

                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount = dt.Rows.Count

                        ' When MaxRows has no value the comparison yields Nothing and no trimming
                        ' happens. With MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept.
                        If rowCount > ci.MaxRows Then
                            ci.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable
                        End If

                        ci.MasterData = dt
                        ' The item is cached only after a successful fill, so an exception earlier
                        ' leaves the list unchanged.
                        CacheItemList.Add(ci)

                        ci.Finalise(pk, startTicks, Nothing, Nothing, Nothing)

                    Catch sqlex As SqlException
                        ci.Finalise(pk, startTicks, Nothing, Nothing, sqlex)
                    Catch ex As Exception
                        ci.Finalise(pk, startTicks, Nothing, ex, Nothing)
                    Finally
                        ' Runs on success and failure alike, releasing the connection and the
                        ' adapter.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter?.Dispose()
                    End Try

                    ' A failed fetch is returned unfiltered, skipping the max-rows callback and
                    ' ApplyLinq.
                    If Not ci.Success Then Return ci

                End If

                If ci.IsMaxRows Then
                    ' Fires for reused truncated items as well as for newly fetched ones.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
                End If

                Return ci.ApplyLinq(JobID)

            Finally
                ' Runs even on a cache hit, when Show was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' JobOptionID is the only InputOutput parameter, and it carries the saved row's key back
        ''' to the caller.
        ''' </summary>
        Public Function Save(Optional JobID As Integer? = Nothing, Optional JobOptionID As Integer? = Nothing, Optional Notes As String = Nothing, Optional OptionNo As Integer? = Nothing, Optional PriceExcVAT As Decimal? = Nothing) As ProcResult

            Dim Params As New List(Of SqlParameter)

            Dim pk As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                Params.Add(ParameterHelper.CreateParameter(Fields.JOBID, SqlDbType.Int, ParameterDirection.Input, JobID))
                Params.Add(ParameterHelper.CreateParameter(Fields.JOBOPTIONID, SqlDbType.Int, ParameterDirection.InputOutput, JobOptionID))
                Params.Add(ParameterHelper.CreateParameter(Fields.NOTES, SqlDbType.NVarChar, ParameterDirection.Input, Notes))
                Params.Add(ParameterHelper.CreateParameter(Fields.OPTIONNO, SqlDbType.Int, ParameterDirection.Input, OptionNo))
                Params.Add(ParameterHelper.CreateParameter(Fields.PRICEEXCVAT, SqlDbType.Decimal, ParameterDirection.Input, PriceExcVAT))

                Dim ret As New ProcResult With {
                    .ProcName = "usp_SaveJobOption",
                    .RootName = "JobOption",
                    .Parameters = Params,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks = DateTime.Now.Ticks

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(12542),
                        .CommandText = ret.ProcName
                    }

                    cmd.Parameters.AddRange(Params.ToArray())

                    cmd.ExecuteNonQuery()

                    ' The key is looked up by its Fields name with an '@' prefix. A DBNull result
                    ' is turned into an exception, so the general catch records the save as
                    ' failed.
                    If cmd.Parameters("@" & Fields.JOBOPTIONID).Value Is DBNull.Value Then
                        Throw New Exception($"No value was returned for {Fields.JOBOPTIONID}")
                    Else
                        ret.ReturnValue = cmd.Parameters("@" & Fields.JOBOPTIONID).Value
                    End If

                    ret.Finalise(pk, startTicks, Nothing, Nothing, Nothing)

                Catch sqlex As SqlException
                    ret.Finalise(pk, startTicks, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    ret.Finalise(pk, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Runs whether or not the save succeeded, and before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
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
