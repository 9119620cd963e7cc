' Gives get, save and delete access to client records through stored procedures, and keeps fetched
' client data in an in-memory cache. Each call opens its own connection from the credentials given
' to the constructor, stamps the shared last-activity time, and wraps the work in the show and
' hide hourglass callbacks. Get first drops expired entries, then returns the matching cached item
' with the latest expiry, or else runs usp_GetClient, trims the rows to the configured limit and
' caches the result. Save and Delete run their procedures, report the outcome through
' ProcResult.Finalise, and then expire related cache whether the procedure succeeded or failed.
#Region "Imports"

Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.Helpers

#End Region

Namespace Silos.Client

    ''' <summary>
    '''     The delegate API for the Client Class
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class API

#Region "Constructor"

        ''' <summary>
        '''     Constructor used to set the Database Credentials
        ''' </summary>
        ''' <param name="appDbCredentials">
        '''     The collection of credentials to be used in the creation of the connection
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        Public Sub New(appDbCredentials As AppDBCredentials)
            ' The credentials are kept for the life of the instance and used unchanged by every
            ' Get, Save and Delete to open a new connection.
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Private Properties"

        ''' <summary>
        ''' Server, Database, UserName and Password are read from here on each database call;
        ''' nothing in this class changes them after construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Cache Properites"

        ''' <summary>
        '''     Holds the Cache Items
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Client"

        ''' <summary>
        ''' Looks up a cache entry by CacheItemID, which Get sets from Date.Now.Ticks at load time,
        ''' not by ClientID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry carries the id, so no match and a duplicate id
                ' both give False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' get
        ''' </summary>
        ''' <param name="ClientID"></param>
        ''' <returns></returns>
        Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

            ' Starts as an empty item for the requested ClientID; it is swapped for a cached item
            ' on a hit, or filled from the database on a miss.
            Dim CacheItem As New CacheItem(ClientID)
            Dim strCaller As String = Nothing

            ' Recorded before any cache or database work, so even a call that fails still counts
            ' as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                '***************************** Look in the Cache ***********************************

                ' Remove expired cache items -
                'tidy up any expired ContentCache
                For n = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each entry present at the start is taken
                    ' exactly once; BlockingCollection is backed by a FIFO queue by default, so
                    ' re-added entries go to the back and are not taken again.
                    Dim expiredItem As CacheItem = Nothing
                    ' An entry is put back only while its expiry is still in the future; for
                    ' example three entries with one expired end as two.
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' General Cache Here 

                For Each item In From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending
                    ' Found the item in the Cache?
                    If item.IsMaxRows Then
                        ' Matches are tried newest expiry first, so the freshest copy for a
                        ' ClientID wins; both branches match on ClientID alone.
                        If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            CacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            CacheItem = item
                            Exit For
                        End If
                    End If

                Next

                ' A new item has no MasterData, while every cached item got its data before being
                ' added, so this branch runs exactly on a cache miss.
                If CacheItem.MasterData Is Nothing Then
                    ' Look in the DB
                    CacheItem.CacheItemID = Date.Now.Ticks
                    CacheItem.ProcName = "usp_GetClient"
                    CacheItem.RootName = "Client"
                    CacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, cache lifetime and row limit all come from the data layer's
                    ' per-procedure settings for usp_GetClient.
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient)
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient)

                    Dim Conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim l_DatabaseCallStartTime As Long = Date.Now.Ticks

                    ' Parameters is set from SQLParameters, which also supplies the command's
                    ' parameters at the AddRange step below.
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        ' The hourglass is shown only on a cache miss, but the outer Finally hides
                        ' it on every path, hits included.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        Conn.OpenConn(_appDbCredentials.Server, _
                                    _appDbCredentials.Database, _
                                    _appDbCredentials.UserName, _
                                    _appDbCredentials.Password)

                        cmd = New SqlCommand
                        cmd.Connection = Conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = CacheItem.QueryTimeout
                        cmd.CommandText = CacheItem.ProcName

                        cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        dt.BeginLoadData()
                        ' BeginLoadData and EndLoadData around Fill switch off notifications and
                        ' constraint checks while the rows load.
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Got here without exception so we were successful
                        Dim i As Integer = dt.Rows.Count

                        ' With MaxRows 100 and 120 rows returned, IsMaxRows becomes True and only
                        ' the first 100 rows are kept; if MaxRows has no value the comparison is
                        ' Nothing, which If treats as False, so nothing is trimmed.
                        If i > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        ' Data is attached before the item is added, so no cached entry is ever
                        ' seen without MasterData.
                        CacheItem.MasterData = dt

                        ' Add the loaded cache to the cache collection
                        CacheItemList.Add(CacheItem)

                        ' Finalise receives the start ticks to time the call; an SqlException goes
                        ' in the fifth argument and any other exception in the fourth.
                        CacheItem.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, Nothing, Nothing)

                    Catch ex As SqlException
                        ' A failed load is never added to the cache, so the next Get for the same
                        ' ClientID queries the database again.
                        CacheItem.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, Nothing, ex)
                    Catch ex As Exception
                        CacheItem.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, ex, Nothing)
                    Finally
                        ' The connection is closed and disposed, and the adapter disposed, whether
                        ' the load succeeded or threw.
                        If Conn IsNot Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        da.Dispose()
                    End Try

                    ' Return the CacheItem as it stands in case of exception or failed attempt to retrieve data
                    If CacheItem.Success = False Then Return CacheItem
                End If

                'Call the max rows handler, if one is set, to determine what route is to be taken
                If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

                ' Failed loads have already returned, so the max-rows handler only sees a
                ' successful load or a cached hit that was trimmed when it was loaded.
                Return CacheItem

            Finally

                ' Exceptions thrown during pruning or searching are not caught here and reach the
                ' caller, but this still runs first.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function



        ''' <summary>
        ''' save
        ''' </summary>
        ''' <param name="AccountManagerUID"></param>
        ''' <param name="AccountRef"></param>
        ''' <param name="ClientID"></param>
        ''' <param name="ClientName"></param>
        ''' <param name="ClientShortName"></param>
        ''' <param name="ClientTypeID"></param>
        ''' <param name="IsActive"></param>
        ''' <param name="MainAddressID"></param>
        ''' <param name="MainFax"></param>
        ''' <param name="MainPhone"></param>
        ''' <param name="Notes"></param>
        ''' <param name="VATNo"></param>
        ''' <returns></returns>
        Public Function [Save](AccountManagerUID As Integer?, AccountRef As String, ClientID As Integer?, ClientName As String, ClientShortName As String, ClientTypeID As Integer?, IsActive As Boolean, MainAddressID As Integer?, MainFax As String, MainPhone As String, Notes As String, VATNo As String) As ProcResult

            Dim ProcResult As ProcResult
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim strCaller As String = Nothing

            ' Set before the parameters are built; an exception from CreateParameter is not caught
            ' by this method and goes to the caller after the hourglass is hidden.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
                parameters.Add(ParameterHelper.CreateParameter("AccountRef", SqlDbType.VarChar, ParameterDirection.Input, AccountRef))
                ' ClientID is the only InputOutput parameter, and the procedure writes the saved
                ' client's id back through it.
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("ClientName", SqlDbType.VarChar, ParameterDirection.Input, ClientName))
                parameters.Add(ParameterHelper.CreateParameter("ClientShortName", SqlDbType.VarChar, ParameterDirection.Input, ClientShortName))
                parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(ParameterHelper.CreateParameter("MainAddressID", SqlDbType.Int, ParameterDirection.Input, MainAddressID))
                parameters.Add(ParameterHelper.CreateParameter("MainFax", SqlDbType.VarChar, ParameterDirection.Input, MainFax))
                parameters.Add(ParameterHelper.CreateParameter("MainPhone", SqlDbType.VarChar, ParameterDirection.Input, MainPhone))
                parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                parameters.Add(ParameterHelper.CreateParameter("VATNo", SqlDbType.VarChar, ParameterDirection.Input, VATNo))

                ' This save path builds the list of parameters itself and takes only its timeout
                ' from the usp_SaveClient settings, not a row limit or cache lifetime.
                ProcResult = New ProcResult With {
                    .ProcName = "usp_SaveClient",
                    .RootName = "Client",
                    .Parameters = parameters,
                    .ProcType = ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim Conn As New Connection
                Dim cmd As SqlCommand
                Dim l_DatabaseCallStartTime As Long = Date.Now.Ticks

                Try
                    Conn.OpenConn(_appDbCredentials.Server, _
                                     _appDbCredentials.Database, _
                                     _appDbCredentials.UserName, _
                                     _appDbCredentials.Password)

                    cmd = New SqlCommand
                    cmd.Connection = Conn.Conn()
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClient)
                    cmd.CommandText = ProcResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A null returned ClientID is thrown as an error, so the general catch below
                    ' records it through Finalise rather than returning an empty ReturnValue.
                    If cmd.Parameters("@ClientID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ClientID")
                    Else
                        ProcResult.ReturnValue = CType(cmd.Parameters("@ClientID").Value, Integer?)
                    End If

                    ProcResult.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    ProcResult.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    ProcResult.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, ex, Nothing)
                Finally
                    ' Related cache is expired in Finally, so it runs after a failed save too, and
                    ' before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                End Try

                ' The ProcResult is returned for both success and failure; the caller tells them
                ' apart from what Finalise recorded.
                Return ProcResult

            Finally

                ' Hides the hourglass that was shown just before the connection opened, and also
                ' runs if building the parameters threw.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' delete
        ''' </summary>
        ''' <param name="ClientID"></param>
        ''' <returns></returns>
        Public Function [Delete](ClientID As Integer?) As ProcResult

            Dim ProcResult As ProcResult
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim strCaller As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' ClientID is input only here, and no output value is read after the delete runs.
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

                ProcResult = New ProcResult With {
                    .ProcName = "usp_DeleteClient",
                    .RootName = "Client",
                    .Parameters = parameters,
                    .ProcType = ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim Conn As New Connection
                Dim cmd As SqlCommand
                Dim l_DatabaseCallStartTime As Long = Date.Now.Ticks

                Try
                    Conn.OpenConn(_appDbCredentials.Server, _
                                     _appDbCredentials.Database, _
                                     _appDbCredentials.UserName, _
                                     _appDbCredentials.Password)

                    cmd = New SqlCommand
                    cmd.Connection = Conn.Conn()
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the usp_DeleteClient settings, looked up separately
                    ' from those for the get and save procedures.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClient)
                    cmd.CommandText = ProcResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    ProcResult.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    ProcResult.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    ProcResult.Finalise(strCaller, l_DatabaseCallStartTime, Nothing, ex, Nothing)
                Finally
                    ' As with Save, related cache is expired whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                End Try

                ' Errors are returned inside the ProcResult rather than thrown, except those
                ' raised before the inner Try is reached.
                Return ProcResult

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class
End Namespace
