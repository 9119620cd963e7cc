' Reads job item report rows through the usp_GetJobItem_Report stored procedure and keeps each
' result in a thread-safe in-memory list for reuse. Get first drops expired entries and then looks
' for a live entry with the same JobID to return. Only when none is found does it open a
' connection, fill a DataTable, trim it to the configured row limit and add it to the list.
' CacheExists lets callers check whether an entry with a given CacheItemID is still held. The
' activity timestamp, the hourglass callbacks and the max-rows handler on RENNONOR are shared with
' the rest of the data layer.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports System.Data

Namespace Silos.JobItem_Report

Public Class API

#Region " Constructors "

    ''' <summary>
    ''' The credentials are kept for later use. Each Get that misses the cache opens its own
    ''' connection with them.
    ''' </summary>
    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Private fields "

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#End Region

    ''' <summary>
    ''' This is the default property, so it is read as api(id). It is True only when exactly one
    ''' cached entry has that CacheItemID, which Get sets from Date.Now.Ticks on a fresh fetch.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim predicate = Function(item As CacheItem) item.CacheItemID = id
            Return CacheItemList.Where(predicate).Count = 1
        End Get
    End Property


    Public Function [Get](
        Optional JobID as integer? = nothing
        ) As CacheItem

        ' Starts as an empty item that holds only the requested JobID. Its MasterData stays
        ' Nothing unless a cached entry replaces it, and that Nothing is how a cache miss is
        ' detected further down.
        Dim returnItem As CacheItem = New CacheItem(JobID)

        Dim generalErrorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' Sweeps the list once, taking each item and putting it back only if it has not yet
            ' expired. The default BlockingCollection store is a queue, so taking from the front
            ' and adding to the back visits each of the Count items once. A failed TryTake just
            ' skips that round.
            For n = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            ' Entries with the latest expiry come first, so when several share a JobID the most
            ' recently fetched one wins. Truncated and full entries alike are reused only on an
            ' exact JobID match.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                If cachedItem.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then
                        returnItem = cachedItem
                        Exit For
                    End If

                Else

                    If Not GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then Continue For
                    returnItem = cachedItem
                    Exit For

                End If

            Next

            If returnItem.MasterData Is Nothing Then

                ' The tick count becomes this entry's key for the CacheExists lookup.
                returnItem.CacheItemID = Date.Now.Ticks
                returnItem.ProcName = "usp_GetJobItem_Report"
                returnItem.RootName = "JobItem_Report"
                returnItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                returnItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobItem_Report)
                returnItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobItem_Report)
                returnItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobItem_Report)

                Dim conn As DAL.Framework.Connection = New DAL.Framework.Connection
                Dim cmdGET As SqlCommand
                Dim sqlDataAdapter As SqlDataAdapter = New SqlDataAdapter
                Dim masterDataTable As DataTable = New DataTable
                Dim startTime As Long = Date.Now.Ticks
                ' SQLParameters builds a new list on every read. The list kept here and the one
                ' given to the command below are therefore separate SqlParameter objects, and
                ' ADO.NET rejects a parameter that already belongs to another collection.
                returnItem.Parameters = returnItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmdGET = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = returnItem.QueryTimeout,
                        .CommandText = returnItem.ProcName
                    }
                    cmdGET.Parameters.AddRange(returnItem.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = cmdGET

                    masterDataTable.BeginLoadData()
                    sqlDataAdapter.Fill(masterDataTable)
                    masterDataTable.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                    ' and only the first 500 rows, in fetch order, are kept.
                    If (masterDataTable.Rows.Count > returnItem.MaxRows) Then
                        returnItem.IsMaxRows = True
                        masterDataTable = masterDataTable.AsEnumerable().Take(returnItem.MaxRows).CopyToDataTable()
                    End If

                    returnItem.MasterData = masterDataTable
                    ' This is reached only after a successful fill, so a failed fetch never enters
                    ' the cache.
                    CacheItemList.Add(returnItem)
                    returnItem.Finalise(generalErrorMessage, startTime)

                Catch ex As SqlException
                    returnItem.Finalise(generalErrorMessage, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    returnItem.Finalise(generalErrorMessage, startTime, Nothing, ex, Nothing)
                Finally
                    ' Runs on every outcome, closing the connection and releasing the adapter
                    ' before the result is examined.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sqlDataAdapter.Dispose()
                End Try

                ' A failed fetch returns here, with its error recorded by Finalise, and so skips
                ' the max-rows handler.
                If Not returnItem.Success Then
                    Return returnItem
                End If

            End If

            ' Fires for both freshly fetched and cached truncated results, so the handler hears of
            ' the truncation each time such an item is returned.
            If returnItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(returnItem)
            End If

            Return returnItem

        Finally
            ' Runs on every path, including cache hits where the show callback was never invoked.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#Region " Friend Properties "

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobItem_Report"

#End Region

End Class
End Namespace
