' Serves permission-type rows from the usp_Permissions_GetPermissionType stored procedure through
' an in-memory, expiring cache held by each API instance. API.Get first drops expired cache items,
' then looks for a cached item whose filters cover the requested IsNotReadOnly and
' PermissionTypeID. If none is found, it runs the procedure and caches the unfiltered result. In
' either case, CacheItem.ApplyLinq then narrows that table to the request and returns it as a new
' CacheItem. Fields supplies the column names that the filtering reads, while RENNONOR supplies
' the timeouts, row limits, expiry settings and the UI hooks called around each load.
Imports ZALRONOR.Common.Helpers

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Data

Namespace Silos.PermissionType
    Public Class API

        ''' <summary>
        ''' Set once in the constructor and used by every database load in Get to open the
        ''' connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Constructors"
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Caching"

        ''' <summary>
        ''' A BlockingCollection is backed by a ConcurrentQueue by default, so TryTake removes the
        ''' oldest-added item; the eviction loop in Get relies on this to visit each item once as it
        ''' takes items and re-adds them at the tail.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PermissionType"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so both a missing ID and a
        ''' duplicated ID give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Get Methods"

        ''' <summary>
        ''' An omitted IsNotReadOnly is Nothing, which is False for a Boolean, so leaving out both
        ''' arguments asks for every row.
        ''' </summary>
        Public Function [Get](Optional IsNotReadOnly As Boolean = Nothing, Optional PermissionTypeID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(IsNotReadOnly, PermissionTypeID)
            Dim debugInfo As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                Dim expiredItem As CacheItem
                ' Takes exactly Count items and re-adds only the unexpired ones; for example, with
                ' three items of which one has expired, three are taken and two come back.
                If CacheItemList.Any(Function(item) item.ExpiryDateTime <= Date.Now) Then
                    Dim pendingCount As Integer = CacheItemList.Count
                    For index As Integer = 1 To pendingCount
                        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then
                            CacheItemList.Add(expiredItem)
                        End If
                    Next
                End If
                Dim cachedItem As CacheItem
                ' Items with the latest expiry are tried first, so the most recently loaded
                ' matching item wins.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' A truncated item lacks rows that other filters might need, so it is reused
                    ' only for an identical request.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.IsNotReadOnly, IsNotReadOnly) AndAlso
                            GeneralHelpers.ExactMatch(cachedItem.PermissionTypeID, PermissionTypeID) Then
                            result = cachedItem
                            Exit For
                        End If
                        ' not a match so next cache item 
                        Continue For
                    End If

                    ' A cached item is reused when it holds a superset of the request; for
                    ' example, an item loaded with (False, Nothing) can serve (True, 5), but an
                    ' item loaded with (True, 5) cannot serve (False, 5).
                    If cachedItem.IsNotReadOnly AndAlso cachedItem.IsNotReadOnly <> IsNotReadOnly Then
                        Continue For
                    End If
                    If cachedItem.PermissionTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.PermissionTypeID, PermissionTypeID) Then
                        Continue For
                    End If

                    result = cachedItem
                    Exit For

                Next

                ' MasterData stays Nothing here only when no cached item was chosen, so this
                ' branch is the database load.
                If result.MasterData Is Nothing Then

                    ' The load time in ticks becomes the ID that CacheExists looks up.
                    result.CacheItemID = Date.Now.Ticks
                    result.ProcName = "usp_Permissions_GetPermissionType"
                    result.RootName = "PermissionType"
                    result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetPermissionType)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetPermissionType)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetPermissionType)

                    Dim connection As New DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startAtTicks = Date.Now.Ticks

                    ' Each read of SQLParameters builds new SqlParameter objects, so the set kept
                    ' in Parameters is separate from the set given to the command, and a parameter
                    ' cannot belong to two collections.
                    result.Parameters = result.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        cmd = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters().ToArray)
                        da.SelectCommand = cmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' For example, 1200 rows with MaxRows of 1000 keep the first 1000 and set
                        ' IsMaxRows; if MaxRows has no value, the comparison is Nothing and no
                        ' truncation happens.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If
                        result.MasterData = dt

                        ' The cache keeps the unfiltered result of this query; callers get a
                        ' filtered copy from ApplyLinq below.
                        CacheItemList.Add(result)


                        result.Finalise(debugInfo, startAtTicks, Nothing, Nothing, Nothing)


                    Catch sqlex As SqlException

                        result.Finalise(debugInfo, startAtTicks, Nothing, Nothing, sqlex)
                    Catch ex As Exception

                        result.Finalise(debugInfo, startAtTicks, Nothing, ex, Nothing)
                    Finally
                        ' Runs on success and on both failure paths, so the connection and adapter
                        ' are released however the load ends.
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load is returned as it is, without the filtering step or the
                    ' max-rows hook.
                    If Not result.Success Then
                        Return result
                    End If

                End If

                ' Fires both for a new truncated load and for a reused truncated cache item.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                Return result.ApplyLinq(IsNotReadOnly, PermissionTypeID)

            Finally
                ' Runs on every exit, including cache hits, even though ShowDALHourGlass is called
                ' only before a database load.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


#End Region


    End Class

#Region "CacheExpiry"
    Public Class CacheExpiry


    End Class
#End Region

#Region "CacheItem"
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Properties"

        Public Property IsNotReadOnly As Boolean
        Public Property PermissionTypeID As Integer?


        ''' <summary>
        ''' Builds a new list on each read, with PermissionTypeID passed as the nullable value it
        ''' holds.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                SQLParameters = New List(Of SqlClient.SqlParameter)
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotReadOnly", SqlDbType.Bit, ParameterDirection.Input, IsNotReadOnly))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PermissionTypeID", SqlDbType.Int, ParameterDirection.Input, PermissionTypeID))

            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                LinqParameters = New List(Of SqlParameter)
                LinqParameters.AddRange(SQLParameters)
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New()

        End Sub
        Public Sub New(IsNotReadOnly As Boolean, PermissionTypeID As Integer?)
            Me.IsNotReadOnly = IsNotReadOnly
            Me.PermissionTypeID = PermissionTypeID

        End Sub
#End Region

#Region "ApplyLinq"
        ''' <summary>
        ''' Copies the cache metadata into a new item that carries the requested filters, then fills
        ''' its table from this item's rows, which leaves this cached item unchanged.
        ''' </summary>
        Public Function ApplyLinq(IsNotReadOnly As Boolean, PermissionTypeID As Integer?) As CacheItem
            Dim result As New CacheItem(Me.IsNotReadOnly, Me.PermissionTypeID)

            result.IsNotReadOnly = IsNotReadOnly
            result.PermissionTypeID = PermissionTypeID

            result.CacheItemID = Me.CacheItemID
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A False IsNotReadOnly or a missing PermissionTypeID leaves that condition
                    ' open; otherwise the row's column must be True or equal the ID. The query is
                    ' deferred, so it runs when rows.Count and CopyToDataTable read it.
                    rows = From row In Me.MasterData
                           Where (Not result.IsNotReadOnly OrElse result.IsNotReadOnly AndAlso row.Field(Of Boolean)(Fields.ISNOTREADONLY)) AndAlso (Not result.PermissionTypeID.HasValue OrElse result.PermissionTypeID.HasValue AndAlso row.Field(Of Int32?)(Fields.PERMISSIONTYPEID) = result.PermissionTypeID)
                           Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for PermissionType", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone gives
                ' an empty table with the same columns.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    result.MasterData = rows.CopyToDataTable
                Else
                    result.MasterData = Me.MasterData.Clone
                End If

            Else
                result.MasterData = Me.MasterData.Copy
            End If

            Return result
        End Function


#End Region

    End Class
#End Region

#Region "Fields"

    ''' <summary>
    ''' Column names for the procedure's result set; ApplyLinq reads ISNOTREADONLY and
    ''' PERMISSIONTYPEID through these.
    ''' </summary>
    Public Module Fields
        Public ADMINNAME As String = "ADMINNAME"
        Public ISNOTREADONLY As String = "ISNOTREADONLY"
        Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
        Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
        Public ISNOTACCESSDENIED As String = "ISNOTACCESSDENIED"
        Public ISACCESSDENIED As String = "ISACCESSDENIED"
        Public ISFULLACCESS As String = "ISFULLACCESS"
        Public ISREADONLY As String = "ISREADONLY"

    End Module
#End Region

End Namespace
