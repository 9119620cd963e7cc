Imports System.Collections.Concurrent
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace Silos.SysDateTime
    ''' <summary>
    ''' Wraps one stored procedure for the server date and time. Results are cached in CacheItemList
    ''' until they expire, and the newest live entry is reused on later calls.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SysDateTime"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is true only when exactly one cached item has this ID, so no match or a
                ' duplicate ID both give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem
            'NOTE: Ok, so here we need to expire all cache items, after this fix
            '(i.e. usp_SysSettings_UpdateSysSettings) runs they will expire them all via a DbExec call to the service.
            'This is quite unconventional.  Normally we update values via the master client layer, NOT touching the api.
            'So, in this instance I have allowed an exception to the rule because frankly, its expensive to expire just
            'those items that are affected by a change in the syssettings table.

            Dim schemaName As String = Nothing

            Dim cacheEntry As CacheItem = New CacheItem()

            Try
                '########### EXPIRY
                For n = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next
                '########### /EXPIRY


                '########### CACHE CHECK
                For Each cachedItem In (From item In CacheItemList
                    Order By item.ExpiryDateTime Descending)
                    cacheEntry = cachedItem
                    Exit For
                Next
                '########### /CACHE CHECK


                '########### CACHE MISS, GET FRESH DATA
                If cacheEntry.MasterData Is Nothing Then

                    '########### CacheItem Creation Props
                    cacheEntry.CacheItemID = Date.Now.Ticks   'used as an identifier for this specific request (null object also has it default to ticks, but set explicitly here because useful sometimes).
                    cacheEntry.ProcName = "usp_System_GetSysDateTime"
                    cacheEntry.RootName = "SysDateTime"

                    '########### CacheItem Behaviour Settings
                    cacheEntry.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold       'debug timings - 0/nullable means don't log this one.
                    ' The same key selects the timeout, the expiry and the row limit.
                    cacheEntry.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetSysDateTime)                 'db timeout
                    cacheEntry.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetSysDateTime)             'how long to cache this
                    cacheEntry.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetSysDateTime)                           'limit rows returned

                    '########### DB Vars
                    Dim dbConnection As Connection = New Connection()
                    Dim cmd As SqlCommand
                    Dim adp = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim startTicks = Date.Now.Ticks

                    'set cacheItem param definitions
                    cacheEntry.Parameters = cacheEntry.SQLParameters

                    Try
                        ' The busy indicator is only shown on a cache miss. The outer Finally
                        ' hides it on every path, including cache hits and early returns.
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        '########### Make DB Call
                        dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        'prepare the SQL Command
                        cmd = New SqlCommand With {
                            .Connection = dbConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheEntry.QueryTimeout,
                            .CommandText = cacheEntry.ProcName
                        }
                        'add the parameters collection
                        cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                        adp.SelectCommand = cmd

                        '########### Execute SQL
                        dt.BeginLoadData()
                        adp.Fill(dt)
                        dt.EndLoadData()

                        '########### Validate max rows restriction returned
                        Dim rowCount = dt.Rows.Count

                        ' MaxRows is nullable. When it is Nothing, the comparison is not True and
                        ' nothing is trimmed. Example: 150 rows with MaxRows 100 keeps the first
                        ' 100 and sets IsMaxRows. With MaxRows 0, CopyToDataTable gets no rows and
                        ' throws, which the general Catch handles.
                        If rowCount > cacheEntry.MaxRows Then
                            cacheEntry.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
                        End If

                        '########### Store the data on the cache item
                        cacheEntry.MasterData = dt

                        '########### CACHE
                        CacheItemList.Add(cacheEntry)

                        cacheEntry.Finalise(schemaName, startTicks)
                    Catch ex As SqlException
                        ' SqlException must stay ahead of Exception. The two are passed in
                        ' different argument positions of Finalise.
                        cacheEntry.Finalise(schemaName, startTicks, , , ex)
                    Catch ex As Exception
                        cacheEntry.Finalise(schemaName, startTicks, , ex)
                    Finally
                        dbConnection?.CloseConn()
                        dbConnection.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed load returns here and skips the max-rows callback. The outer
                    ' Finally still hides the busy indicator.
                    If Not cacheEntry.Success Then
                        Return cacheEntry
                    End If

                End If
                ' This also runs for cache hits, so a trimmed entry fires the callback on every
                ' call that returns it.
                If cacheEntry.IsMaxRows Then
                    'you can handle it as you see fit, throw a big event, log in to a xref file, etc.
                    Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
                End If

                Return cacheEntry

            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem
        'NOTE: LinqXMLParameters only needs be a subset of empty to simulate only parameters that are database types, NOT user types.
        'For user types, calling ToXML() and passing the document in as a parameter.  This is because SQL does not allow a table input
        'parameter unless it is a database defined type passed through from ado.net.
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list is built on every read, so adding to the returned list changes
                ' nothing. This procedure takes no parameters.
                Return New List(Of SqlParameter)
            End Get
        End Property

        ''' <summary>
        ''' This is a copy of SQLParameters and is always empty here.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim list = New List(Of SqlParameter)
                list.AddRange(SQLParameters)

                Return list
            End Get
        End Property
    End Class
End Namespace
