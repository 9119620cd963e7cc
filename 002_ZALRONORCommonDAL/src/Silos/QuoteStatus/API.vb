Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Delegates
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Interfaces

Namespace Silos.QuoteStatus
    '''<summary>
    ''' Holds the methods to interact with the underlying database.
    ''' Public Methods are the entry point to this class.
    ''' All public methods must return a Framework.ProcResult or Framework.CacheItem object. These objects contain the data that is passed back to the client
    ''' Extend the methods in the API class to mirror the stored procedures you need.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property [CacheItemList] As BlockingCollection(Of CacheItem)
        Friend Property [CacheName] As String = "QuoteStatus"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id; a duplicate id gives False.
                Return (From item In CacheItemList Where item.CacheItemId = id Select item).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "1 or more object(s)"
        ''' <summary>
        ''' Reads every quote status through usp_GetQuoteStatus, which takes no parameters, so one
        ''' cached item serves every caller.
        ''' </summary>
        Public Function [Get]() As CacheItem
            'Create a new CacheItem. This is what is returned. Its results will already be in cache, or will be created and added to cache below
            Dim returnObject As New CacheItem()
            Dim errorText As String = Nothing
            'Update the DataLayer if the application is accessing the database
            RENNONOR.LastActivityDateTime = Date.Now
            'Always start a method wrapped in a try/finally to ensure that the hourglass is removed
            Try
                'Always remove any expired records from cache
                Dim expiredRecords = From item In CacheItemList Where item.ExpiryDateTime <= Date.Now
                Dim expiredList = expiredRecords.ToList()
                For i = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso Not expiredList.Contains(taken) Then CacheItemList.Add(taken)
                Next
                'Look for the item in cache. 
                'These item.PropertyName variables are declared automatically when linq expressions are created in the IDE. This is a beautiful and horrid feature.
                For Each cachedItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                    'Retrieve the item from cache
                    returnObject = cachedItem
                    ' There is no key to match. The first item in descending ExpiryDateTime order,
                    ' the one expiring last, is returned.
                    Exit For
                Next
                'If the cacheItem is not in cache, create it
                If returnObject.MasterData Is Nothing Then
                    'Create a unique CacheItemID from the cacheItem
                    returnObject.CacheItemID = Date.Now.Ticks
                    'populate the method name and top level element name
                    returnObject.ProcName = "usp_GetQuoteStatus"
                    ' Timeout, cache minutes and max rows below are all read with the same key,
                    ' 10193.
                    returnObject.RootName = "QuoteStatus"
                    'Populate the Performance Logging Threshold
                    returnObject.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    'How long before the query times out?
                    returnObject.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuoteStatus)
                    'How long do we cache for?
                    returnObject.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuoteStatus)
                    'How many rows are we prepared to send to the UI?
                    returnObject.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuoteStatus)

                    Dim conn As New Connection 'Utility function to create a new SQLConnection object to our database and state.
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim results As New DataTable 'This will contain the data returned by the procedure
                    Dim databaseCallStart = Date.Now.Ticks

                    ' SQLParameters is an empty list, built new on each read.
                    returnObject.Parameters = returnObject.SQLParameters
                    Try
                        ' Show is only called on a cache miss, but Hide runs on every exit, so
                        ' Hide can run without a matching Show.
                        RENNONOR.ShowDALHourGlass?.Invoke() 'Is there any delegate code defined in RENNONOR?
                        'This method handles its own exceptions, it will not throw an error
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        'Instantiate a new SQLCommand from the SQLConnection
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = returnObject.QueryTimeout, .CommandText = returnObject.ProcName}
                        'Add the parameters
                        cmd.Parameters.AddRange(returnObject.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        'Execute the procedure
                        results.BeginLoadData()
                        adapter.Fill(results)
                        results.EndLoadData()
                        'Can the cacheitem legitimately contain MaxRows of data?
                        Dim rowcount As Integer = results.Rows.Count
                        ' More than MaxRows sets IsMaxRows; with MaxRows 50 and 60 rows back, the
                        ' first 50 are kept.
                        If rowcount > returnObject.MaxRows Then
                            returnObject.IsMaxRows = True
                            ' CopyToDataTable throws on an empty sequence, so a MaxRows of 0 with
                            ' any rows ends in the general catch.
                            results = results.AsEnumerable().Take(returnObject.MaxRows).CopyToDataTable()
                        End If
                        ' Cached only after a complete fill, so a failed read is retried on the
                        ' next Get.
                        returnObject.MasterData = results
                        'Add the object to Cache
                        CacheItemList.Add(returnObject)
                        returnObject.Finalise(errorText, databaseCallStart)
                    Catch ex As SqlException
                        returnObject.Finalise(errorText, databaseCallStart, , , ex)
                    Catch ex As Exception
                        returnObject.Finalise(errorText, databaseCallStart, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    'if the method failed, return the error message
                    If Not returnObject.Success Then
                        Return returnObject
                    End If
                End If
                'if the method worked but user feedback is required (user owns the data)
                If returnObject.IsMaxRows Then
                    ' This also runs on cache hits, so a truncated result raises the handler each
                    ' time it is served.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(returnObject)
                End If
                Return returnObject
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

    End Class
End Namespace
