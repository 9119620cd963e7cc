' Reads, saves and deletes stock locations through stored procedures, and keeps read results in an
' in-memory cache held in CacheItemList. Get first drops expired entries, then looks for a cached
' entry it can reuse, and runs usp_GetStockLocation only when no entry fits; it adds the new
' result to the list and then narrows the rows with ApplyLinq. Save and Delete call their
' procedures directly and run the CacheExpiry routines in their inner Finally blocks, so cached
' reads are expired even when the call fails. Every public method stamps
' RENNONOR.LastActivityDateTime first and invokes the hide-hourglass callback on the way out.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Foundation
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants


Namespace Silos.StockLocation


Public Class API

    ''' <summary>
    ''' True only when exactly one cached entry has this CacheItemID, so both no match and duplicate
    ''' ids give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    ''' <summary>
    ''' The credentials are kept for the object's lifetime and used to open every connection these
    ''' methods make.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Public Function [Get](Optional IsActive As Boolean = False, Optional LocationID As Integer? = Nothing) As CacheItem

        ' This starts as an item that carries the request's filters; it is either replaced by a
        ' matching cached entry or, when its MasterData is Nothing, filled from the database
        ' below.
        Dim ci As New CacheItem(IsActive, LocationID)
        Dim Message As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        ' The outer Finally runs HideDALHourGlass on every return path, including the early return
        ' after a failed query, although the hourglass is only shown when the database is queried.
        Try
            'retrieve cache data
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, so each entry present at the start is taken once.
                ' The BlockingCollection defaults to queue order, so entries that are put back go
                ' behind the ones not yet checked: with 3 entries, one of them expired, 2 remain
                ' afterwards.
                Dim RemovedItem As CacheItem = Nothing
                If CacheItemList.TryTake(RemovedItem) AndAlso RemovedItem.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(RemovedItem)
            Next

            ' Entries with the latest expiry are checked first, so the most recently cached match
            ' wins.
            For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated entry holds only part of the rows, so it is reused only when both
                ' filters match the request exactly.
                If cached.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cached.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(cached.LocationID, LocationID) Then
                        ci = cached
                        Exit For
                    End If
                Else
                    ' A full entry fetched with IsActive True cannot serve a request for IsActive
                    ' False. An entry fetched with False is accepted for either value, so an entry
                    ' cached for (False, no LocationID) serves a request for (True, 5), and
                    ' ApplyLinq then narrows the rows.
                    If cached.IsActive AndAlso cached.IsActive <> IsActive Then Continue For
                    If cached.LocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cached.LocationID, LocationID) Then Continue For
                    ci = cached
                    Exit For
                End If
            Next
            If ci.MasterData Is Nothing Then
                'populate cache item's properties
                ci.CacheItemID = System.DateTime.Now.Ticks
                ci.ProcName = "usp_GetStockLocation"
                ci.RootName = "StockLocation"
                ci.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ' The timeout, expiry and row limit are looked up per procedure, so each stored
                ' procedure can have its own settings.
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation)

                Dim Conn As New Connection
                Dim Cmd As SqlCommand
                Dim Da As New SqlDataAdapter
                Dim Dt As New DataTable
                Dim dtStart As Long = System.DateTime.Now.Ticks

                ci.Parameters = ci.SQLParameters

                Try
                    ' The hourglass is shown only on a cache miss, because cached reads return
                    ' without touching the database.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    'connect to the database and execute the stored procedure
                    Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    Cmd = New SqlCommand With {
                    .Connection = Conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = ci.QueryTimeout,
                    .CommandText = ci.ProcName
                    }
                    'add the procedure's parameters
                    Cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                    Da.SelectCommand = Cmd
                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' the rows, and EndLoadData restores them.
                    Dt.BeginLoadData()
                    Da.Fill(Dt)
                    Dt.EndLoadData()

                    Dim rowCount As Integer = Dt.Rows.Count
                    ' MaxRows is nullable, and in VB a comparison with Nothing is treated as
                    ' False, so without a limit nothing is truncated. With 1200 rows and MaxRows
                    ' 1000, the first 1000 rows are kept and IsMaxRows is set.
                    If rowCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        Dt = Dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                    End If

                    ci.MasterData = Dt

                    ' This line is reached only when the fill succeeded, so failed queries are
                    ' never added to the cache.
                    CacheItemList.Add(ci)
                    ci.Finalise(Message, dtStart, Nothing, Nothing, Nothing)

                Catch sqlEx As SqlException
                    ci.Finalise(Message, dtStart, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    ci.Finalise(Message, dtStart, Nothing, ex, Nothing)
                Finally
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                    Da.Dispose()
                End Try

                ' A failed query returns the unfiltered item as Finalise left it, and the max-rows
                ' handler and ApplyLinq are skipped.
                If Not ci.Success Then Return ci
            End If

            ' Both a freshly truncated result and a reused truncated cache entry are passed to the
            ' handler.
            If ci.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
            End If

            Return ci.ApplyLinq(IsActive, LocationID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Public Function Save(ByVal IsActive As Boolean, ByVal StockLocationID As Integer?, ByVal StockLocationName As String) As ProcResult

        Dim Parameters As New List(Of SqlParameter)
        Dim Message As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            Parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            ' InputOutput lets the procedure send back the id of the saved row, which is read
            ' after ExecuteNonQuery.
            Parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.InputOutput, StockLocationID))
            Parameters.Add(ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))

            Dim pr As New ProcResult With {
            .ProcName = "usp_SaveStockLocation",
            .RootName = "StockLocation",
            .Parameters = Parameters,
            .ProcType = Enums.ProcType.SAVE,
            .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim Conn As New Connection
            Dim Cmd As SqlCommand
            Dim dtStart As Long = System.DateTime.Now.Ticks

            Try
                'connect to the database and execute the stored procedure
                Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                Cmd = New SqlCommand With {
                    .Connection = Conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockLocation),
                    .CommandText = pr.ProcName
                }
                'add the procedure's parameters, including the output parameter
                Cmd.Parameters.AddRange(Parameters.ToArray)
                Cmd.ExecuteNonQuery()
                ' The lookup uses the "@" prefix, so it depends on CreateParameter naming the
                ' parameter that way. A DBNull result is turned into an exception so that the
                ' general Catch records the save as a failure.
                If Cmd.Parameters("@StockLocationID").Value Is System.DBNull.Value Then
                    Throw New Exception("No value was returned for StockLocationID")
                Else
                    pr.ReturnValue = CType(Cmd.Parameters("@StockLocationID").Value, Integer?)
                End If
                pr.Finalise(Message, dtStart, Nothing, Nothing, Nothing)
            Catch sqlEx As SqlException
                pr.Finalise(Message, dtStart, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                pr.Finalise(Message, dtStart, Nothing, ex, Nothing)
            Finally
                ' Cache expiry runs in Finally, even when the save failed, so a Get afterwards
                ' cannot reuse results from before a partial change.
                CacheExpiry.ExpireSaveRelatedCache()

                If Conn IsNot Nothing Then
                    Conn.CloseConn()
                End If
                Conn.Dispose()
            End Try

            Return pr

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Public Function Delete(ByVal StockLocationID As Integer?) As ProcResult

        Dim Parameters As New List(Of SqlParameter)
        Dim Message As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' The id is input only, so Delete returns no value from the procedure; the outcome is
            ' whatever Finalise records.
            Parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

            Dim pr As New ProcResult With {
            .ProcName = "usp_DeleteStockLocation",
            .RootName = "StockLocation",
            .Parameters = Parameters,
            .ProcType = Enums.ProcType.DELETE,
            .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim Conn As New Connection
            Dim Cmd As SqlCommand
            Dim dtStart As Long = System.DateTime.Now.Ticks

            Try
                'connect to the database and execute the stored procedure
                Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                Cmd = New SqlCommand With {
                    .Connection = Conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteStockLocation),
                    .CommandText = pr.ProcName
                }
                'add the procedure's parameters
                Cmd.Parameters.AddRange(Parameters.ToArray)
                Cmd.ExecuteNonQuery()
                pr.Finalise(Message, dtStart, Nothing, Nothing, Nothing)
            Catch sqlEx As SqlException
                pr.Finalise(Message, dtStart, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                pr.Finalise(Message, dtStart, Nothing, ex, Nothing)
            Finally
                ' As in Save, cache expiry runs whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()

                If Conn IsNot Nothing Then
                    Conn.CloseConn()
                End If
                Conn.Dispose()
            End Try

            Return pr
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation"

    '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Private ReadOnly _appDbCredentials As AppDBCredentials

End Class


End Namespace
