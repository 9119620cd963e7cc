Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Delegates
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Interfaces
Namespace Silos.QuoteOption
    '''<summary>
    ''' Holds the methods to interact with the underlying database.
    ''' Public Methods are the entry point to this class.
    ''' All public methods must return a Framework.ProcResult or Framework.CacheItem object. These objects contain the data that is passed back to the client
    ''' Extend the methods in the API class to mirror the stored procedures you need.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property [CacheItemList] As BlockingCollection(Of CacheItem)
        Friend Property [CacheName] As String = "QuoteOption"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id; no match and a duplicate id
                ' both give False.
                Return (From item In CacheItemList Where item.CacheItemId = id Select item).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            ' The cache starts empty, so the first Get for any QuoteID always goes to the
            ' database.
            CacheItemList = New BlockingCollection(Of CacheItem)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "1 or more object(s)"
        ''' <summary>
        ''' QuoteID is the cache key and is compared with ExactMatch, so a call with no QuoteID can
        ''' be served from an item cached with no QuoteID.
        ''' </summary>
        Public Function [Get](Optional QuoteID As Integer? = Nothing) As CacheItem
            'Nullable types are used in the parameter list to accomodate database types that accept nulls for column values, particularly in searches
            'Create a new CacheItem. This is what is returned. Its results will already be in cache, or will be created and added to cache below
            Dim returnObject As New CacheItem(QuoteID)
            Dim errorText As String = Nothing
            'Update the DataLayer if the application is accessing the database
            RENNONOR.LastActivityDateTime = Date.Now
            'Always start a method wrapped in a try/finally to ensure that the hourglass is removed
            Try
                'Always remove any expired records from cache
                For n = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                'Look for the item in cache. 
                'These item.PropertyName variables are declared automatically when linq expressions are created in the IDE. This is a beautiful and horrid feature.
                For Each cachedItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                    'Retrieve the item from cache
                    If cachedItem.IsMaxRows Then
                        'Always use ExactMatch in comparisons rather than = so that nulls are evaluated correctly
                        If GeneralHelpers.ExactMatch(cachedItem.QuoteID, QuoteID) Then
                            ' The list is ordered by ExpiryDateTime descending, so of several
                            ' items with the same QuoteID the one expiring last is returned.
                            returnObject = cachedItem
                            Exit For
                        End If
                    Else
                        'Always use ExactMatch in comparisons rather than = so that nulls are evaluated correctly
                        If GeneralHelpers.ExactMatch(cachedItem.QuoteID, QuoteID) Then
                            returnObject = cachedItem
                            Exit For
                        End If
                    End If
                Next
                'If the cacheItem is not in cache, create it
                If returnObject.MasterData Is Nothing Then
                    'Create a unique CacheItemID from the cacheItem
                    returnObject.CacheItemID = Date.Now.Ticks
                    'populate the method name and top level element name
                    returnObject.ProcName = "usp_GetQuoteOption"
                    ' Timeout, cache minutes and max rows below are all read with the same key,
                    ' 10201.
                    returnObject.RootName = "QuoteOption"
                    'Populate the Performance Logging Threshold
                    returnObject.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    'How long before the query times out?
                    returnObject.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuoteOption)
                    'How long do we cache for?
                    returnObject.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuoteOption)
                    'How many rows are we prepared to send to the UI?
                    returnObject.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuoteOption)

                    Dim conn As New Connection 'Utility function to create a new SQLConnection object to our database and state.
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim results As New DataTable 'This will contain the data returned by the procedure
                    ' Taken before the connection opens, so the span handed to Finalise covers
                    ' connecting, executing and filling.
                    Dim databaseCallStart = Date.Now.Ticks

                    ' SQLParameters builds a new list on each read, so Parameters holds different
                    ' SqlParameter objects from those added to the command. A SqlParameter can
                    ' belong to only one command's collection.
                    returnObject.Parameters = returnObject.SQLParameters
                    Try
                        ' Show is only called on a cache miss, but Hide runs in the outer Finally
                        ' on every exit, so Hide can run without a matching Show.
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
                        ' BeginLoadData suspends constraint checks and index upkeep during Fill;
                        ' EndLoadData turns them back on and throws if the loaded rows break a
                        ' constraint.
                        adapter.Fill(results)
                        results.EndLoadData()
                        'Can the cacheitem legitimately contain MaxRows of data?
                        Dim rowcount As Integer = results.Rows.Count
                        ' Only more than MaxRows sets IsMaxRows; exactly MaxRows rows is not
                        ' flagged. With MaxRows 500 and 620 rows back, the first 500 are kept and
                        ' cached.
                        If rowcount > returnObject.MaxRows Then
                            returnObject.IsMaxRows = True
                            ' CopyToDataTable throws on an empty sequence, so a MaxRows of 0 with
                            ' any rows returned ends in the general catch and nothing is cached.
                            results = results.AsEnumerable().Take(returnObject.MaxRows).CopyToDataTable()
                        End If
                        ' The item reaches the cache only after a complete fill, so a failed read
                        ' is never cached and the next Get goes to the database again.
                        returnObject.MasterData = results
                        'Add the object to Cache
                        CacheItemList.Add(returnObject)
                        returnObject.Finalise(errorText, databaseCallStart)
                    Catch ex As SqlException
                        ' SqlException goes in a different argument slot from other exceptions, so
                        ' Finalise can tell the two apart.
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
                        ' A failed read returns here, so HandleDALIsMaxRows only ever sees
                        ' successful results.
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

        ''' <summary>
        ''' Inserts or updates a quote option through usp_SaveQuoteOption and returns the saved
        ''' QuoteOptionID in ReturnValue. Pass Nothing as QuoteOptionID for a new row so the
        ''' database assigns the id.
        ''' </summary>
        Public Function Save(IsConfirmed As Boolean,
                            Notes As String,
                            PriceExcVAT As Decimal?,
                            QuoteID As Integer?,
                            QuoteOptionID As Integer?) As ProcResult
            'Create a variable to hold the SQLParameters. Its initialised as a new list
            'Create an string to house an error message should the database call result in an exception
            Dim parameters As New List(Of SqlParameter)
            Dim errorText As String = Nothing
            'Update the DataLayer if the application is accessing the database
            RENNONOR.LastActivityDateTime = Date.Now
            'Always start a method wrapped in a Try/Finally to ensure the hourglass is removed
            Try
                'We always need to provide the handle for the database object so that it can populate it
                'For new items, we don't populate this value. We allow the database to assign the value. That's an example of where a number in a query is not a magic number
                parameters.Add(ParameterHelper.CreateParameter("IsConfirmed", SqlDbType.Bit, ParameterDirection.Input, IsConfirmed))
                parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                parameters.Add(ParameterHelper.CreateParameter("PriceExcVAT", SqlDbType.Money, ParameterDirection.Input, PriceExcVAT))
                parameters.Add(ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))
                ' InputOutput so the id assigned by the database comes back in this same
                ' parameter.
                parameters.Add(ParameterHelper.CreateParameter("QuoteOptionID", SqlDbType.Int, ParameterDirection.InputOutput, QuoteOptionID))
                'Instantiate a new ProcResult object
                Dim returnObject As New ProcResult With {.ProcName = "usp_SaveQuoteOption", .RootName = "QuoteOption", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
                RENNONOR.ShowDALHourGlass?.Invoke() 'Is there any delegate code defined in RENNONOR?
                'A Connection object to the database.
                Dim conn As New Connection 'Utility function to create a new SQLConnection object to our database and state.
                Dim cmd As SqlCommand
                Dim databaseCallStart = Date.Now.Ticks
                Try
                    'This method handles its own exceptions, it will not throw an error
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    'Instantiate a new SQLCommand from the SQLConnection
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveQuoteOption), .CommandText = returnObject.ProcName}
                    'Add the parameters
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' An empty output id counts as a failure; this Exception is caught below and
                    ' reported through Finalise.
                    If cmd.Parameters("@QuoteOptionID").Value Is DBNull.Value Then Throw New Exception("No value was returned for QuoteOptionID")
                    ' Looked up by its @-prefixed name, which must match the name the parameter
                    ' has in the command.
                    returnObject.ReturnValue = cmd.Parameters("@QuoteOptionID").Value
                    returnObject.Finalise(errorText, databaseCallStart)
                Catch sqex As SqlException
                    returnObject.Finalise(errorText, databaseCallStart, , , sqex)
                Catch ex As Exception
                    returnObject.Finalise(errorText, databaseCallStart, , ex)
                Finally
                    ' Runs in Finally, so the related caches are cleared even when the save failed
                    ' or threw.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
                Return returnObject
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one quote option through usp_DeleteQuoteOption. This method does not set
        ''' ReturnValue.
        ''' </summary>
        Public Function Delete(QuoteOptionID As Integer?) As ProcResult
            'Create a variable to hold the SQLParameters. Its initialised as a new list
            'Create an string to house an error message should the database call result in an exception
            Dim parameters As New List(Of SqlParameter)
            Dim errorText As String = Nothing
            'Update the DataLayer if the application is accessing the database
            RENNONOR.LastActivityDateTime = Date.Now
            'Always start a method wrapped in a Try/Finally to ensure the hourglass is removed
            Try
                parameters.Add(ParameterHelper.CreateParameter("QuoteOptionID", SqlDbType.Int, ParameterDirection.Input, QuoteOptionID))
                'Instantiate a new ProcResult object
                Dim returnObject As New ProcResult With {.ProcName = "usp_DeleteQuoteOption", .RootName = "QuoteOption", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
                RENNONOR.ShowDALHourGlass?.Invoke() 'Is there any delegate code defined in RENNONOR?
                'A Connection object to the database.
                Dim conn As New Connection 'Utility function to create a new SQLConnection object to our database and state.
                Dim cmd As SqlCommand
                Dim databaseCallStart = Date.Now.Ticks
                ' The timeout key here is 10200, separate from 10201 for reads and 10202 for
                ' saves.
                Try
                    'This method handles its own exceptions, it will not throw an error
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    'Instantiate a new SQLCommand from the SQLConnection
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteQuoteOption), .CommandText = returnObject.ProcName}
                    'Add the parameters
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    returnObject.Finalise(errorText, databaseCallStart)
                Catch sqex As SqlException
                    returnObject.Finalise(errorText, databaseCallStart, , , sqex)
                Catch ex As Exception
                    returnObject.Finalise(errorText, databaseCallStart, , ex)
                Finally
                    ' As with Save, caches are cleared whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
                Return returnObject
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


#End Region
    End Class
End Namespace
