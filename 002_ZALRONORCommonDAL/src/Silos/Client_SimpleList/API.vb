' Serves the simple client list from an in-process cache and calls usp_GetClient_SimpleList only
' when no cached entry can answer the request. Get purges expired entries from CacheItemList,
' picks the newest usable entry, and fetches and caches one on a miss. It then returns a copy
' filtered by CacheItem.ApplyLinq. Here the only filter is IsActive, so matching comes down to one
' flag.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data

Namespace Silos.Client_SimpleList
    Public Class API

        ''' <summary>
        ''' Used only to open the connection on a cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Client_SimpleList"

        ''' <summary>
        ''' True only when exactly one cached entry carries this id, which is the tick count stamped
        ''' on it when it was fetched.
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
        ''' A new CacheItem with the requested flag starts as the result and a matching cached entry
        ''' replaces it; MasterData still being Nothing after matching means a fetch is needed.
        ''' </summary>
        Public Function [Get](Optional ByVal IsActive As Boolean = False) As CacheItem
            Dim LResult As CacheItem = New CacheItem(IsActive)
            Dim LException As String = Nothing
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                Dim LCacheCount As Integer = CacheItemList.Count
                Dim LExpiredItems As CacheItem = Nothing
                ' LCacheCount fixes the number of takes, so each entry present at the start is
                ' examined once and only unexpired ones go back.
                For LIndex As Integer = 1 To LCacheCount
                    If CacheItemList.TryTake(LExpiredItems) AndAlso LExpiredItems.ExpiryDateTime > Date.Now Then
                        CacheItemList.Add(LExpiredItems)
                    End If
                Next

                ' Newest expiry first, so the most recently cached usable entry is chosen.
                For Each LMaxRowsCheckItem As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    If LMaxRowsCheckItem.IsMaxRows Then
                        ' A truncated entry lacks rows, so it can serve only a request with the
                        ' same flag value.
                        If GeneralHelpers.ExactMatch(LMaxRowsCheckItem.IsActive, IsActive) Then
                            LResult = LMaxRowsCheckItem
                            Exit For
                        End If
                    Else
                        ' A complete entry cached with False holds all rows and serves either
                        ' request, while one cached with True serves only True.
                        If LMaxRowsCheckItem.IsActive AndAlso Not LMaxRowsCheckItem.IsActive = IsActive Then
                            Continue For
                        End If
                        LResult = LMaxRowsCheckItem
                        Exit For
                    End If
                Next

                ' Before fetching, stamp the entry with the procedure name and its per-procedure
                ' timeout, expiry and row limit.
                If LResult.MasterData Is Nothing Then
                    LResult.CacheItemID = DateTime.Now.Ticks
                    LResult.ProcName = "usp_GetClient_SimpleList"
                    LResult.RootName = "Client_SimpleList"
                    LResult.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    LResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_SimpleList)
                    LResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_SimpleList)
                    LResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_SimpleList)

                    Dim LConnection As New Connection
                    Dim LCommand As SqlCommand
                    Dim LAdapter As New SqlDataAdapter
                    Dim LDataTable As New DataTable
                    Dim LStartTicks As Long = DateTime.Now.Ticks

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

                        ' Example: with MaxRows 500 and 650 rows returned, the table keeps 500
                        ' rows and IsMaxRows becomes True.
                        If LRowCount > LResult.MaxRows Then
                            LResult.IsMaxRows = True
                            LDataTable = LDataTable.AsEnumerable.Take(LResult.MaxRows).CopyToDataTable
                        End If

                        LResult.MasterData = LDataTable

                        ' Reached only after a successful fill, so a failed fetch is never cached.
                        Me.CacheItemList.Add(LResult)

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

                    ' On a failed fetch, the unfiltered entry is returned so the caller can check
                    ' Success.
                    If Not LResult.Success Then
                        Return LResult
                    End If

                End If


                If LResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(LResult)

                ' Callers get a filtered copy, and the cached rows stay whole for later requests.
                Return LResult.ApplyLinq(IsActive)

            Finally
                ' Runs on every exit, cache hits included.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
    End Class
End Namespace
