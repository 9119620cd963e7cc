' Serves stock-take list queries from an in-memory cache, and calls usp_GetStockTake_List only
' when no cached result can answer a request. Get first purges expired entries and then looks for
' an entry that covers the request. If none does, it loads, caps and stores a new one. On success
' it returns a filtered copy from ApplyLinq. RENNONOR supplies the settings and the hourglass and
' max-rows callbacks.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockTake_List
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance; each entry is one procedure result plus the
        ''' filters it was loaded with.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
        Friend Property CacheName As String = "StockTake_List"

        ''' <summary>
        ''' True only when exactly one entry has the id; no entry, or duplicate entries, give False.
        ''' </summary>
        Public readonly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        Public Function [Get](Optional ByVal DateFrom As System.Nullable(Of Date) = Nothing, Optional ByVal DateTo As System.Nullable(Of Date) = Nothing, Optional ByVal IsUnconfirmed As Boolean = False, Optional ByVal LocationID As System.Nullable(Of Integer) = Nothing) As CacheItem

            ' Stays the result unless a cached entry matches; if MasterData is still Nothing
            ' afterwards, the database must be queried.
            Dim newItem As New CacheItem(DateFrom, DateTo, IsUnconfirmed, LocationID)
            Dim CacheItemID As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                Dim item As CacheItem

                ' Count is read once, so each entry present at the start is taken once and put
                ' back only if it has not expired, which drops the expired ones.
                For n = 1 To Me.CacheItemList.Count
                    If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
                Next

                ' Entries with the latest expiry are tried first, so the most recent matching load
                ' wins.
                For Each cachedItem In Me.CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' A truncated result serves only an identical request, because filtering an
                    ' incomplete table could miss rows.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.DateFrom, DateFrom) AndAlso
                                GeneralHelpers.ExactMatch(cachedItem.DateTo, DateTo) AndAlso
                                GeneralHelpers.ExactMatch(cachedItem.IsUnconfirmed, IsUnconfirmed) AndAlso
                                GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then
                            newItem = cachedItem
                            Exit For
                        End If
                    Else
                        ' A complete result needs the same dates but may be broader than the
                        ' request, because a cached IsUnconfirmed of False or a cached LocationID
                        ' of Nothing covers all rows. An entry loaded for LocationID Nothing
                        ' serves a request for 5, while one loaded for 5 is skipped for a request
                        ' for 7 or Nothing.
                        If Not GeneralHelpers.ExactMatch(cachedItem.DateFrom, DateFrom) Then
                            Continue For
                        ElseIf Not GeneralHelpers.ExactMatch(cachedItem.DateTo, DateTo) Then
                            Continue For
                        ElseIf cachedItem.IsUnconfirmed AndAlso Not cachedItem.IsUnconfirmed = IsUnconfirmed Then
                            Continue For
                        ElseIf cachedItem.LocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then
                            Continue For
                        Else
                            newItem = cachedItem
                            Exit For
                        End If
                    End If
                Next

                If newItem.MasterData Is Nothing Then

                    newItem.CacheItemID = Date.Now.Ticks
                    newItem.ProcName = "usp_GetStockTake_List"
                    newItem.RootName = "StockTake_List"
                    newItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    newItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTake_List)
                    newItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTake_List)
                    newItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTake_List)

                    Dim db As New ZALRONOR.Common.DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim ad As New SqlDataAdapter
                    Dim dt As DataTable = New DataTable
                    Dim ts As Long = Date.Now.Ticks

                    newItem.Parameters = newItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlCommand() With {.Connection = db.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newItem.QueryTimeout, .CommandText = newItem.ProcName}
                        cmd.Parameters.AddRange(newItem.SQLParameters.ToArray)
                        ad.SelectCommand = cmd
                        dt.BeginLoadData()
                        ad.Fill(dt)
                        dt.EndLoadData()

                        ' With MaxRows 500 and 620 rows returned, the first 500 are kept and
                        ' IsMaxRows is set.
                        If dt.Rows.Count > newItem.MaxRows Then
                            newItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable
                        End If

                        newItem.MasterData = dt
                        ' The entry is added only after Fill succeeds, so a failed load is never
                        ' cached.
                        Me.CacheItemList.Add(newItem)

                        newItem.Finalise(CacheItemID, ts, Nothing, Nothing, Nothing)

                    Catch sex As SqlException
                        newItem.Finalise(CacheItemID, ts, Nothing, Nothing, sex)
                    Catch ex As Exception
                        newItem.Finalise(CacheItemID, ts, Nothing, ex, Nothing)
                    Finally
                        If Not db Is Nothing Then db.CloseConn()
                        db.Dispose()
                        ad.Dispose()
                    End Try

                    ' A failed load is returned unfiltered, and the max-rows handler and ApplyLinq
                    ' are skipped.
                    If Not newItem.Success Then
                        Return newItem
                    End If

                End If

                If newItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)

                ' The filters of this request, not those of the cached entry, decide which rows
                ' the returned copy holds.
                Return newItem.ApplyLinq(IsUnconfirmed, LocationID)

            Finally

                ' Runs on cache hits as well, although ShowDALHourGlass is invoked only before a
                ' database query.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class
End Namespace
