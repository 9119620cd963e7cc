' Serves the two-factor type lookup from a cache held in a blocking collection. Get first takes
' every item out once and keeps only those whose expiry is still ahead. It then reuses the
' remaining item with the latest expiry. If none remains, it runs the stored procedure, cuts the
' table down to the configured row limit, adds the new item to the collection and finalises it
' with the start ticks. The hourglass is hidden on every exit from Get, but it is shown only when
' a database load starts.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.TwoFactorType

    Public Class API
#Region "Class Level Fields & Properties"

        ''' <summary>
        ''' Credentials are kept for the life of the instance and used to open a connection whenever
        ''' Get has to load.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' The cache is shared by every call to Get on this instance. An item is added only after
        ''' the fill has completed without an exception.
        ''' </summary>
        Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TwoFactorType"

        ''' <summary>
        ''' This returns True only when exactly one item carries the ID, so a duplicate ID gives
        ''' False. IDs are the tick values set when an item is loaded.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList
                         Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Public Methods"
        Public Function [Get]() As CacheItem
            Dim result As New CacheItem With {.ProcName = "usp_Permissions_GetTwoFactorType", .RootName = "TwoFactorType", .RootDisplayName = "TwoFactorType"}
            Dim instanceName As String = Nothing

            ' The activity time is stamped on every call, whether or not the cache is hit.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
#Region "Drop Aged Items"
                ' Each item is taken once and put back only if its expiry is after now.
                For n = 1 To CacheItemList.Count
                    ' An item whose expiry equals the current time is not put back, so it counts
                    ' as aged.
                    Dim dumped As CacheItem = Nothing
                    If CacheItemList.TryTake(dumped) AndAlso dumped.ExpiryDateTime > Date.Now Then CacheItemList.Add(dumped)
                Next
#End Region


#Region "Check for existing cache item"
                ' Sorting by expiry descending means the freshest survivor is reused. With an
                ' empty collection the loop body never runs, and result stays the new item built
                ' above.
                For Each item As CacheItem In (From item1 As CacheItem In CacheItemList
                                                Order By item1.ExpiryDateTime Descending)
                    result = item
                    Exit For
                Next
#End Region

                ' A reused item already has MasterData and skips the database. A freshly built
                ' item has none and goes to the load.
                If result.MasterData Is Nothing Then
                    ' The load time in ticks becomes the ID that CacheExists looks for.
                    result.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row limit are all read from data layer settings
                    ' using the same key.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(21768)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(21768)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(21768)

#Region "Load components"
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    ' Ticks at the start of the load are handed to Finalise on both the success
                    ' and the failure paths.
                    Dim startDateTime As Long = Date.Now.Ticks
#End Region

#Region "Execute"
                    result.Parameters = result.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke
                        ' A failed open is turned into an exception, so the general catch
                        ' finalises the item with the connection's error text.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else
                            cmd = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = result.QueryTimeout,
                                .CommandText = result.ProcName
                            }
                            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                            da.SelectCommand = cmd
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            Dim iCount As Integer = dt.Rows.Count
                            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is
                            ' set and only the first 500 rows are kept. If MaxRows is 0 while rows
                            ' exist, CopyToDataTable gets an empty sequence and throws, which the
                            ' general catch finalises as an error.
                            If iCount > result.MaxRows Then
                                result.IsMaxRows = True
                                dt = (From row As DataRow In dt.AsEnumerable Take result.MaxRows).CopyToDataTable
                            End If

                            result.MasterData = dt

                            'Cache the data
                            CacheItemList.Add(result)
                            ' The item is already in the cache when Finalise runs, so later calls
                            ' can reuse it.
                            result.Finalise(instanceName, startDateTime)
                        End If
                    Catch sqlEx As SqlException
                        ' SQL errors and other errors are passed to Finalise in different argument
                        ' positions.
                        result.Finalise(instanceName, startDateTime, Nothing, Nothing, sqlEx)
                    Catch ex As Exception
                        result.Finalise(instanceName, startDateTime, Nothing, ex)
                    Finally
                        ' The connection is closed and the adapter disposed whether the fill
                        ' succeeded or threw.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
#End Region

                    ' A failed load returns here, so the max-rows handler below runs only for
                    ' successful or cached results.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                ' The flag travels with the cached item, so every later cache hit on a truncated
                ' table raises the handler again.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

#Region "Set the source"
                Return result
#End Region

            Finally
                ' Hide runs on every exit, including cache hits where Show was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function


#End Region

#Region "Private Methods"


#End Region
    End Class

End Namespace
