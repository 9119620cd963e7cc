' Serves the client list from an in-process cache and calls the usp_GetClient_List stored
' procedure only when no cached entry can answer a request. Get first drops expired entries, then
' looks for a cached CacheItem whose stored filters cover the requested ones, and fetches and
' caches a new entry if none does. On success it returns a copy built by CacheItem.ApplyLinq
' rather than the cached entry itself. CacheItemList is shared by every call on the same API
' instance, and the database is reached with the credentials given to the constructor.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data

Namespace Silos.Client_List
    Public Class API

        ''' <summary>
        ''' Used only to open the connection when a cache miss forces a database call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Client_List"

        ''' <summary>
        ''' True only when exactly one cached entry carries this id, which is the tick count stamped
        ''' on it at fetch time.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' A new CacheItem holding the requested filters starts as the result, and a matching
        ''' cached entry replaces it; MasterData still being Nothing after matching is what signals
        ''' a cache miss.
        ''' </summary>
        Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal AccountManagerUID As Integer? = Nothing, Optional ByVal ClientTypeID As Integer? = Nothing, Optional ByVal IsActive As Boolean = False) As CacheItem
            Dim LResult As CacheItem = New CacheItem(DBSearchText, AccountManagerUID, ClientTypeID, IsActive)
            Dim LException As String = Nothing
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now



            Try

                Dim LExpiredItems As CacheItem

                ' Takes each entry out once and puts back only those whose ExpiryDateTime is still
                ' in the future; the loop bound is read once, so re-added entries are not taken
                ' again in this pass.
                For LIndex As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(LExpiredItems) AndAlso LExpiredItems.ExpiryDateTime > Date.Now Then
                        CacheItemList.Add(LExpiredItems)
                    End If
                Next

                Dim LMaxRowsCheckItem As CacheItem
                ' Newest expiry first, so when several entries match, the most recently cached one
                ' wins.
                For Each LMaxRowsCheckItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' A truncated entry lacks the rows past MaxRows, so it can stand in only for a
                    ' request with exactly the same four filters.
                    If LMaxRowsCheckItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(LMaxRowsCheckItem.DBSearchText, DBSearchText) AndAlso
GeneralHelpers.ExactMatch(LMaxRowsCheckItem.AccountManagerUID, AccountManagerUID) AndAlso
GeneralHelpers.ExactMatch(LMaxRowsCheckItem.ClientTypeID, ClientTypeID) AndAlso
GeneralHelpers.ExactMatch(LMaxRowsCheckItem.IsActive, IsActive) Then

                            LResult = LMaxRowsCheckItem
                            Exit For
                        End If
                    Else
                        ' A complete entry can serve a narrower request because ApplyLinq narrows
                        ' its rows later. The search text must match, since only the procedure
                        ' applies it. A cached filter left at Nothing or False held every row; for
                        ' example, an entry cached with AccountManagerUID Nothing serves a request
                        ' for 7, while one cached for 7 serves only 7.
                        If LMaxRowsCheckItem.DBSearchText = DBSearchText Then

                            If LMaxRowsCheckItem.AccountManagerUID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(LMaxRowsCheckItem.AccountManagerUID, AccountManagerUID) Then
                                Continue For
                            End If

                            If LMaxRowsCheckItem.ClientTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(LMaxRowsCheckItem.ClientTypeID, ClientTypeID) Then
                                Continue For
                            End If

                            If LMaxRowsCheckItem.IsActive AndAlso Not LMaxRowsCheckItem.IsActive = IsActive Then
                                Continue For
                            End If
                            LResult = LMaxRowsCheckItem
                            Exit For
                        End If
                    End If
                Next

                ' On a cache miss, stamp the entry with its procedure name and its per-procedure
                ' timeout, expiry and row limit, then fetch.
                If LResult.MasterData Is Nothing Then

                    LResult.CacheItemID = DateTime.Now.Ticks
                    LResult.ProcName = "usp_GetClient_List"
                    LResult.RootName = "Client_List"
                    LResult.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    LResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_List)
                    LResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_List)
                    LResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_List)

                    Dim LConnection As New Connection
                    Dim LCommand As SqlCommand
                    Dim LAdapter As New SqlDataAdapter
                    Dim LDataTable As New DataTable
                    Dim LStartTicks As Long = DateTime.Now.Ticks

                    ' Each read of SQLParameters builds a new list, so the entry's record and the
                    ' command get separate lists.
                    LResult.Parameters = LResult.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        LConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        LCommand = New SqlCommand With {
    .Connection = LConnection.Conn,
    .CommandType = CommandType.StoredProcedure,
    .CommandTimeout = LResult.QueryTimeout,
    .CommandText = LResult.ProcName
}
                        LCommand.Parameters.AddRange(LResult.SQLParameters.ToArray)
                        LAdapter.SelectCommand = LCommand


                        LDataTable.BeginLoadData()
                        LAdapter.Fill(LDataTable)
                        LDataTable.EndLoadData()

                        Dim LRowCount As Integer = LDataTable.Rows.Count

                        ' Example: with MaxRows 1000 and 1200 rows returned, the first 1000 are
                        ' kept and IsMaxRows is set, which limits later reuse of this entry.
                        If LRowCount > LResult.MaxRows Then
                            LResult.IsMaxRows = True
                            LDataTable = LDataTable.AsEnumerable.Take(LResult.MaxRows).CopyToDataTable
                        End If

                        LResult.MasterData = LDataTable

                        ' Only an entry whose fill succeeded reaches the cache; a failure jumps to
                        ' the catch blocks before this line.
                        Me.CacheItemList.Add(LResult)

                        ' Finalise gets the start ticks, and the exception slots tell it how the
                        ' fetch failed: SQL errors go in the last slot and other errors in the one
                        ' before.
                        LResult.Finalise(LException, New Long?(LStartTicks), Nothing, Nothing, Nothing)
                    Catch EX_DAL As SqlException
                        LResult.Finalise(LException, New Long?(LStartTicks), Nothing, Nothing, EX_DAL)
                    Catch EX As Exception
                        LResult.Finalise(LException, New Long?(LStartTicks), Nothing, EX, Nothing)
                    Finally

                        If LConnection IsNot Nothing Then
                            LConnection.CloseConn()
                        End If

                        LConnection.Dispose()
                        LAdapter.Dispose()

                    End Try

                    ' On failure the unfiltered entry is returned as it is, so the caller can
                    ' check Success.
                    If Not LResult.Success Then
                        Return LResult
                    End If

                End If

                If LResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(LResult)

                ' Filtering works on a new table built from the cached rows, so the cached
                ' MasterData stays whole for later requests.
                Return LResult.ApplyLinq(AccountManagerUID, ClientTypeID, IsActive)

            Finally
                ' Runs on every exit, including cache hits, where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try



        End Function


    End Class

End Namespace
