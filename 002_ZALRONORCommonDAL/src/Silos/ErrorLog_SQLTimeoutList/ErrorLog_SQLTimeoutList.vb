' Returns the SQL timeout error log for a date range. Results are cached in memory per API
' instance, and on a cache miss the data comes from the usp_System_GetErrorLog_SQLTimeoutList
' stored procedure. API.Get first removes expired CacheItem entries from its BlockingCollection,
' then looks for an entry whose From and To dates match exactly. Only when no entry has data does
' it open a connection, fill a DataTable, cut it to the configured row cap and add the result to
' the cache. CacheItem holds the date filter and builds the procedure parameters from it. The
' RENNONOR hooks show and hide the hourglass and report results that were cut short.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Reflection
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ErrorLog_SQLTimeoutList
    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' A cache entry keyed by its date filter. Two requests share an entry only when both nullable
    ''' dates match exactly, so Nothing matches only Nothing.
    ''' </summary>
    Public Class CacheItem : Inherits DAL.Framework.CacheItem

        Public Property FromDateTime As Date?
        Public Property ToDateTime As Date?

#Region " SQL "

        ''' <summary>
        ''' Builds a new list with new parameters on every read. This lets result.Parameters and the
        ''' SqlCommand each get their own instances rather than sharing one list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameterList As New List(Of SqlParameter)
                parameterList.Add(ParameterHelper.CreateParameter("FromDateTime", SqlDbType.DateTime, ParameterDirection.Input, Me.FromDateTime))
                parameterList.Add(ParameterHelper.CreateParameter("ToDateTime", SqlDbType.DateTime, ParameterDirection.Input, Me.ToDateTime))
                Return parameterList
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the same parameters as SQLParameters, so callers can change it
        ''' without touching the list SQLParameters returns.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameterList As New List(Of SqlParameter)
                parameterList.AddRange(Me.SQLParameters)
                Return parameterList
            End Get
        End Property

#End Region

        Public Sub New()
        End Sub

        Public Sub New(ByVal FromDateTime As Date?, ByVal ToDateTime As Date?)
            Me.FromDateTime = FromDateTime
            Me.ToDateTime = ToDateTime
        End Sub

    End Class

    Public Class API

        ''' <summary>
        ''' The cache store. BlockingCollection allows concurrent Take and Add, which the expiry
        ''' pass in Get depends on.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ErrorLog_SQLTimeoutList"

        ''' <summary>
        ''' True only when exactly one cached entry has this ID. Zero matches or duplicate IDs both
        ''' give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Either argument can be Nothing. The pair of dates is the cache key and is also passed to
        ''' the procedure unchanged.
        ''' </summary>
        Public Function [Get](Optional ByVal FromDateTime As Date? = Nothing, Optional ByVal ToDateTime As Date? = Nothing) As CacheItem

            Dim result As New CacheItem(FromDateTime, ToDateTime)
            result.ProcName = "usp_System_GetErrorLog_SQLTimeoutList"
            result.RootName = "ErrorLog_SQLTimeoutList"
            result.RootDisplayName = "ErrorLog_SQLTimeoutList"

            Dim procAccessLogGuid As String = Nothing

            ' Records activity on every call, whether the result comes from the cache or from the
            ' database.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Remove expired cache
                ' ---------------------------------------------------
                Dim expiryCheckCount As Integer = Me.CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                ' The Count snapshot limits the pass to the items present at the start. With the
                ' default FIFO queue, items added back go to the back and are not checked again.
                ' Example: with 3 items, one of them expired, there are 3 takes and 2 adds.
                While expiryCheckCount > 0 AndAlso Me.CacheItemList.TryTake(takenItem)
                    expiryCheckCount -= 1
                    ' Expired entries are removed before the lookup so an expired result is never
                    ' handed back. Entries still valid are put back.
                    If takenItem.ExpiryDateTime > DateTime.Now Then
                        Me.CacheItemList.Add(takenItem)
                    End If
                End While

                'Get cache if it exists
                ' ---------------------------------------------------

                For Each item In Me.CacheItemList.OrderByDescending(Function(x As CacheItem) x.ExpiryDateTime)
                    ' Both branches accept an entry only when both dates match exactly. Because
                    ' the list is sorted by descending ExpiryDateTime, the match that expires
                    ' latest wins.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.FromDateTime, FromDateTime) AndAlso
                            GeneralHelpers.ExactMatch(item.ToDateTime, ToDateTime) Then
                            result = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.FromDateTime, FromDateTime) AndAlso
                            GeneralHelpers.ExactMatch(item.ToDateTime, ToDateTime) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                'If MasterData is Nothing, get fresh data and update cache
                If result.MasterData Is Nothing Then

                    ' Tick count of the current time; this is the ID that CacheExists searches
                    ' for.
                    result.CacheItemID = Date.Now.Ticks

                    ' Timeout, cache lifetime and row cap are all read with the same key, so they
                    ' are set together for this procedure.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(21483)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(21483)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(21483)

                    Dim dbConnection As New DAL.Framework.Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dT As New System.Data.DataTable
                    Dim procAccessID As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        'openconn
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        'sqlcommand
                        command = New SqlCommand() With {
                            .Connection = dbConnection.Conn,
                            .CommandType = System.Data.CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }
                        command.Parameters.AddRange(result.SQLParameters.ToArray)
                        adapter.SelectCommand = command
                        '--------------------------------------------------------------------------------------
                        'execute the command
                        dT.BeginLoadData()
                        adapter.Fill(dT)
                        dT.EndLoadData()

                        'Check MaxRows setting and handle accordingly
                        If dT.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dT = dT.AsEnumerable.Take(result.MaxRows).CopyToDataTable 'enumerable.take returns only the specified number of top elements in the result
                        End If

                        result.MasterData = dT 'populate the cach from the dataset
                        ' The entry is cached only after the fill succeeds. A failed call never
                        ' adds an entry, so the next call with the same dates tries the database
                        ' again.
                        CacheItemList.Add(result) 'Add to AppCache

                        ' Finalise runs after the add in every path. In the catch blocks, the
                        ' SqlException and any other exception go into separate arguments.
                        result.Finalise(procAccessLogGuid, procAccessID, Nothing, Nothing, Nothing)

                    Catch ex As SqlException
                        result.Finalise(procAccessLogGuid, procAccessID, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(procAccessLogGuid, procAccessID, Nothing, ex, Nothing)
                    Finally
                        If dbConnection IsNot Nothing Then
                            dbConnection.CloseConn()
                        End If
                        dbConnection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Failed results return here, so HandleDALIsMaxRows is not raised for them.
                    If Not result.Success Then
                        Return result
                    End If

                End If

                ' Runs for cached hits as well as fresh loads, so every truncated result is
                ' reported each time it is returned.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                Return result
            Finally
                ' Runs on every call, including cache hits where ShowDALHourGlass was never
                ' invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Module Fields
        Public EVENTNAMECOUNT As String = "EVENTNAMECOUNT"
    End Module
End Namespace
