' Serves job list queries and keeps each result set in a shared, thread-safe cache keyed by the
' filter values used to fetch it. Get first drops expired entries from CacheItemList, then looks
' for a cached entry whose criteria fit the request, and only when none is found runs the
' usp_GetJob_List stored procedure, caps the rows and, with caching on, stores the new entry.
' RENNONOR.UseCache decides both whether the lookup happens and whether new results are stored.
' Every result that is not a failure is returned through ApplyLinq with the caller's non-date
' filters, and the hourglass callbacks bracket the database work.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.Job_List
Public Class API
    ''' <summary>
    ''' Used only when a query is needed, to open the connection with its server, database, user
    ''' name and password.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Created with the default BlockingCollection constructor, which is backed by a
    ''' ConcurrentQueue, so TryTake removes the oldest item and Add appends to the end; the expiry
    ''' sweep in Get relies on this order.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' Returns True only when exactly one cached item has this ID, so duplicate IDs give False. IDs
    ''' come from the clock ticks assigned when an item is queried.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)()
        CacheName = "Job_List"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Overloads Function [Get](
        Optional CompletionDateFrom As Date? = Nothing,
        Optional CompletionDateTo As Date? = Nothing,
        Optional StartDateFrom As Date? = Nothing,
        Optional StartDateTo As Date? = Nothing,
        Optional BuildTypeID As Integer? = Nothing,
        Optional CabTypeID As Integer? = Nothing,
        Optional ChassisNo As String = Nothing,
        Optional ClientContactID As Integer? = Nothing,
        Optional ClientID As Integer? = Nothing,
        Optional EndClientID As Integer? = Nothing,
        Optional IsActive As Boolean = False,
        Optional JobByUID As Integer? = Nothing,
        Optional JobNo As Integer? = Nothing,
        Optional JobStatusID As Integer? = Nothing,
        Optional PORef As String = Nothing,
        Optional ProductionYear As Integer? = Nothing,
        Optional QuoteID As Integer? = Nothing,
        Optional QuoteNo As Integer? = Nothing) As CacheItem

        ' Retrieve a list of items. You might need to retrieve different lists e.g based
        ' on different parameter values, so we will cache different lists for different
        ' sets of conditions.
        Dim criteriaMatchItem As New CacheItem(CompletionDateFrom, CompletionDateTo, StartDateFrom, StartDateTo, BuildTypeID, CabTypeID, ChassisNo, ClientContactID, ClientID, EndClientID, IsActive, JobByUID, JobNo, JobStatusID, PORef, ProductionYear, QuoteID, QuoteNo)
        Dim errMsg As String = Nothing

        ' Stamped on every call, cache hit or not, before any lookup or database work.
        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        ' The Finally makes HideDALHourGlass run on every exit, including cache hits and the early
        ' return of a failed query.
        Try

            ' With caching off, no lookup happens and a successful query is not added to the
            ' list below.
            If Common.Helpers.RENNONOR.UseCache Then

                ' Remove expired items
                For pass As Integer = 1 To CacheItemList.Count
                    ' The pass count is fixed at the starting Count, and each pass takes the head
                    ' item and re-adds it only while unexpired. With 3 items of which 1 has
                    ' expired, three passes leave the 2 live ones in the list.
                    Dim takenItem As CacheItem = Nothing
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then
                        CacheItemList.Add(takenItem)
                    End If
                Next

                ' Search for list
                For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' Entries are tried in descending ExpiryDateTime order, so the latest-expiring
                    ' match wins. A capped entry holds only its first MaxRows rows, so it is
                    ' reused only when every criterion matches exactly.
                    If existingItem.IsMaxRows Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(existingItem.CompletionDateFrom, CompletionDateFrom) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.CompletionDateTo, CompletionDateTo) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StartDateFrom, StartDateFrom) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StartDateTo, StartDateTo) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.BuildTypeID, BuildTypeID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.CabTypeID, CabTypeID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ChassisNo, ChassisNo) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ClientContactID, ClientContactID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.EndClientID, EndClientID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.IsActive, New Boolean?(IsActive)) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.JobByUID, JobByUID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.JobNo, JobNo) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.JobStatusID, JobStatusID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.PORef, PORef) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ProductionYear, ProductionYear) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.QuoteID, QuoteID) _
                            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(existingItem.QuoteNo, QuoteNo) _
                            Then
                            criteriaMatchItem = existingItem
                            ' Use this result.
                            Exit For
                        Else
                            Continue For
                        End If
                    Else

                        ' The two date ranges are compared on every uncapped entry, whether or not
                        ' the entry has them set.
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.CompletionDateFrom, CompletionDateFrom) Then
                            Continue For
                        End If

                        If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.CompletionDateTo, CompletionDateTo) Then
                            Continue For
                        End If

                        If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StartDateFrom, StartDateFrom) Then
                            Continue For
                        End If

                        If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StartDateTo, StartDateTo) Then
                            Continue For
                        End If
                        ' An ID filter on the cached entry is checked only when that entry had it
                        ' set. An entry cached with no BuildTypeID accepts any requested value:
                        ' with cached Nothing and requested 5, the entry is kept, and 5 is later
                        ' passed to ApplyLinq.
                        If existingItem.BuildTypeID.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.BuildTypeID, BuildTypeID) Then
                                Continue For
                            End If
                        End If
                        If existingItem.CabTypeID.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.CabTypeID, CabTypeID) Then
                                Continue For
                            End If
                        End If
                        If existingItem.ChassisNo IsNot Nothing Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ChassisNo, ChassisNo) Then
                                Continue For
                            End If
                        End If
                        If existingItem.ClientContactID.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ClientContactID, ClientContactID) Then
                                Continue For
                            End If
                        End If
                        If existingItem.ClientID.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) Then
                                Continue For
                            End If
                        End If
                        If existingItem.EndClientID.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.EndClientID, EndClientID) Then
                                Continue For
                            End If
                        End If
                        ' An entry cached with IsActive False accepts either requested value. One
                        ' cached with True is reused only for a True request.
                        If existingItem.IsActive Then
                            If existingItem.IsActive <> IsActive Then
                                Continue For
                            End If
                        End If
                        If existingItem.JobByUID.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.JobByUID, JobByUID) Then
                                Continue For
                            End If
                        End If
                        If existingItem.JobNo.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.JobNo, JobNo) Then
                                Continue For
                            End If
                        End If
                        ' JobStatusID, like the dates, is compared on every entry whether set or
                        ' not.
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.JobStatusID, JobStatusID) Then
                            Continue For
                        End If
                        ' VB string comparison treats Nothing and an empty string as equal, so a
                        ' missing PORef matches "" here.
                        If existingItem.PORef <> PORef Then
                            Continue For
                        End If
                        If existingItem.ProductionYear.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ProductionYear, ProductionYear) Then
                                Continue For
                            End If
                        End If
                        If existingItem.QuoteID.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.QuoteID, QuoteID) Then
                                Continue For
                            End If
                        End If
                        If existingItem.QuoteNo.HasValue Then
                            If Not Common.Helpers.GeneralHelpers.ExactMatch(existingItem.QuoteNo, QuoteNo) Then
                                Continue For
                            End If
                        End If

                        ' The first entry that survives every check is returned in place of the
                        ' fresh item.
                        criteriaMatchItem = existingItem
                        ' Use this result.
                        Exit For

                    End If

                Next
            End If

            ' When no entry was chosen, or caching is off, criteriaMatchItem is still the item
            ' built from the arguments, and it is queried if it holds no MasterData.
            If criteriaMatchItem.MasterData Is Nothing Then

                ' Found no data in cache; need to do SQL query.

                criteriaMatchItem.CacheItemID = DateTime.Now.Ticks
                ' The item gets a tick-based ID and records its own procedure, root name, timeout,
                ' cache expiry and row cap from the DataLayer settings for this procedure. These
                ' are fixed before the query runs.
                criteriaMatchItem.ProcName = "usp_GetJob_List"
                criteriaMatchItem.RootName = "Job_List"
                criteriaMatchItem.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                criteriaMatchItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJob_List)
                criteriaMatchItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJob_List)
                criteriaMatchItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJob_List)

                With criteriaMatchItem

                    Dim CnxApp As New Connection()
                    Dim cmdApp As SqlClient.SqlCommand
                    Dim daApp As New SqlClient.SqlDataAdapter()
                    Dim dtApp As New DataTable()
                    Dim timeStart As Long = DateTime.Now.Ticks
                    ' The SQL parameters come from the item's criteria, so the query filters by
                    ' the same values later used for cache matching.
                    .Parameters = .SQLParameters

                    Try

                        ' The hourglass is shown only on the database path, but the outer Finally
                        ' hides it on every call.
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        CnxApp.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmdApp = New SqlClient.SqlCommand() With {
                            .Connection = CnxApp.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = criteriaMatchItem.QueryTimeout,
                            .CommandText = criteriaMatchItem.ProcName
                        }
                        cmdApp.Parameters.AddRange(.SQLParameters.ToArray)

                        daApp.SelectCommand = cmdApp
                        ' BeginLoadData and EndLoadData bracket Fill, so notifications and
                        ' constraint checks are suspended while rows load.
                        dtApp.BeginLoadData()
                        daApp.Fill(dtApp)
                        dtApp.EndLoadData()

                        Dim rowCount As Integer = dtApp.Rows.Count
                        ' MaxRows is nullable, and when it is Nothing the comparison is not True,
                        ' so no cap applies. With MaxRows 500 and 650 rows returned, IsMaxRows
                        ' becomes True and only the first 500 rows are kept.
                        If rowCount > .MaxRows Then
                            .IsMaxRows = True
                            dtApp = dtApp.AsEnumerable().Take(.MaxRows.Value).CopyToDataTable()
                        End If
                        .MasterData = dtApp

                        ' Only a completed fill is cached, and UseCache is checked again at this
                        ' point.
                        If Common.Helpers.RENNONOR.UseCache Then CacheItemList.Add(criteriaMatchItem)

                        ' Finalise gets the start ticks for timing. A SqlException goes in the
                        ' fifth argument and any other exception in the fourth, so the two kinds
                        ' of failure stay distinct.
                        criteriaMatchItem.Finalise(errMsg, timeStart)

                    Catch ex As SqlClient.SqlException

                        criteriaMatchItem.Finalise(errMsg, timeStart, , , ex)

                    Catch ex As Exception

                        criteriaMatchItem.Finalise(errMsg, timeStart, , ex)

                    Finally
                        ' The connection is closed and disposed and the adapter disposed whether
                        ' or not the fill failed.
                        CnxApp?.CloseConn()
                        CnxApp.Dispose()
                        daApp.Dispose()
                    End Try

                    ' A failed item skips the max-rows handler and ApplyLinq. It was never cached,
                    ' since Add comes only after a completed fill.
                    If Not .Success Then
                        ' Return failed result.
                        Return criteriaMatchItem
                    End If

                End With

            End If

            ' Success
            If criteriaMatchItem.IsMaxRows Then
                ' The handler fires for capped results whether they came fresh from the database
                ' or from the cache.
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(criteriaMatchItem)
            End If
            ' The dates, JobStatusID and PORef are left out here because every reused uncapped
            ' entry was already compared on them. The filters that a broader cached entry may have
            ' lacked are passed on.
            Return criteriaMatchItem.ApplyLinq(
                    BuildTypeID,
                    CabTypeID,
                    ChassisNo,
                    ClientContactID,
                    ClientID,
                    EndClientID,
                    IsActive,
                    JobByUID,
                    JobNo,
                    ProductionYear,
                    QuoteID,
                    QuoteNo
                    )

        Finally
            ' Also runs on cache hits, where ShowDALHourGlass was never invoked.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
