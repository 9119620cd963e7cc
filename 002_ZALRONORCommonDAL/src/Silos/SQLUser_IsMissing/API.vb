' Provides one cached result set from a stored procedure that takes no parameters. Each Get call
' clears expired entries out of the BlockingCollection, then returns the entry with the latest
' ExpiryDateTime. If none is left, it runs the procedure with the constructor's credentials, trims
' the rows to MaxRows, and stores and returns the new entry. Errors are recorded on the entry
' through Finalise, never thrown. The show-hourglass callback fires only around the query, and
' hide fires on every exit.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.SQLUser_IsMissing
Public Class API

Private ReadOnly _appDbCredentials As AppDBCredentials
Friend Property CacheItemList As BlockingCollection(Of CacheItem)
Friend Property CacheName As String

Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    CacheItemList = New BlockingCollection(Of CacheItem)
    CacheName = "SQLUser_IsMissing"
    _appDbCredentials = appDbCredentials
End Sub

Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
        ' True only for exactly one match; each entry's ID is the Date.Now.Ticks value from when
        ' it was built.
        Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1)
    End Get
End Property

Public Function [Get]() As CacheItem

    ' MasterData starts as Nothing here; that value is the signal, checked below, to query the
    ' database.
    Dim cacheEntry As CacheItem = New CacheItem()
    Dim errorOut As String = Nothing

    '' Reset AppServer last activity
    ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

    Try

        '' Expire previous cacheitems if any
        Dim pending As Int32 = CacheItemList.Count
        ' Reused by every pass; TryTake overwrites it each time, so a stale value from an earlier
        ' pass is never tested.
        Dim taken As CacheItem = Nothing
        ' pending fixes the count before the loop starts, so entries re-added at the back of the
        ' default queue are not revisited. With four entries, four takes check each one once.
        For i As Int32 = 1 To pending
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then
                CacheItemList.Add(taken)
            End If
        Next

        '' Check if it's already in the cache
        For Each item In CacheItemList.OrderByDescending(Function(outparam) outparam.ExpiryDateTime)
            ' The entry that expires last wins, and every caller shares that same instance.
            cacheEntry = item
            Exit For
        Next

        If cacheEntry.MasterData Is Nothing Then
            '' Doesn't exist in cache so pull it from the dB
            '' Populate primary cache key with constructors defaults.
            cacheEntry.CacheItemID = Date.Now.Ticks
            cacheEntry.ProcName = "usp_Permissions_GetSQLUser_IsMissing"
            cacheEntry.RootName = "SQLUser_IsMissing"
            cacheEntry.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
            cacheEntry.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_IsMissing)
            cacheEntry.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_IsMissing)
            cacheEntry.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_IsMissing)

            Dim dbConnection As New Connection()
            Dim command As SqlCommand
            Dim adapter As New SqlDataAdapter()
            Dim table As New DataTable()

            '' Used to determine time to run query
            Dim sqlWatch As Int64 = Date.Now.Ticks

            '' Add the parameters to the collection here to catch customer sproc [ParameterArray] attribute violations.
            cacheEntry.Parameters = cacheEntry.SQLParameters

            Try
                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                '' SqlConnection
                dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                '' SqlCommand
                command = New SqlCommand() With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}
                ' SQLParameters gives a new list here, so the command doesn't reuse the
                ' SqlParameter objects held in Parameters, which another collection would reject.
                command.Parameters.AddRange(cacheEntry.SQLParameters.ToArray())

                '' SqlDataAdaptor
                adapter.SelectCommand = command

                '' DataTable
                table.BeginLoadData()
                adapter.Fill(table)
                table.EndLoadData()
                Dim rowCount As Int32 = table.Rows.Count
                ' Example: with MaxRows 1000 and 1500 rows, IsMaxRows is set and the first 1000
                ' rows are copied into a new table. If MaxRows has no value, the comparison yields
                ' Nothing and the branch is skipped.
                If (rowCount > cacheEntry.MaxRows) Then
                    cacheEntry.IsMaxRows = True

                    '' return only the first <Max> rows.
                    table = table.AsEnumerable().Take(cacheEntry.MaxRows.Value).CopyToDataTable()
                End If
                cacheEntry.MasterData = table

                '' Add cache entry
                CacheItemList.Add(cacheEntry)

                '' Complete (No Errors)
                cacheEntry.Finalise(errorOut, sqlWatch, Nothing, Nothing, Nothing)

            Catch sex As SqlException
                ' SQL errors and general errors go to different Finalise arguments, and both end
                ' here without reaching the caller.
                cacheEntry.Finalise(errorOut, sqlWatch, Nothing, Nothing, sex)
            Catch ex As Exception
                cacheEntry.Finalise(errorOut, sqlWatch, Nothing, ex, Nothing)
            Finally
                ' Runs after success or failure, so the connection and adapter are always
                ' released.
                dbConnection?.CloseConn()
                dbConnection.Dispose()
                adapter.Dispose()
            End Try

            ' Failed entries leave here, before the max-rows callback.
            If Not (cacheEntry.Success) Then
                Return cacheEntry
            End If
        End If

        '' If IsMaxRows then raise event that it Occured
        If (cacheEntry.IsMaxRows) Then
            ' Cached truncated entries raise this callback again on every call until they expire.
            ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
        End If

        Return cacheEntry

    Finally

        ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

    End Try

End Function

End Class
End Namespace
