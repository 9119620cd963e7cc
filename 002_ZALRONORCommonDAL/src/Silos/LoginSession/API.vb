' Serves login-session data for a user from an in-process cache and falls back to the stored
' procedure usp_Permissions_GetLoginSession when no cached item with data exists. It also saves
' sessions through usp_Permissions_SaveLoginSession. Get first purges expired items from the
' shared CacheItemList and then searches it by DBUserID. Only on a miss does it open a connection
' with the constructor's credentials, fill a DataTable and cache the resulting item. Both Get and
' Save stamp RENNONOR.LastActivityDateTime, report database errors through Finalise rather than
' throwing them, and invoke the RENNONOR hourglass callbacks around the work.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.LoginSession

    Public Class API

        ''' <summary>
        ''' Server, database, user name and password used for every connection that Get and Save
        ''' open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared store of loaded items. BlockingCollection lets concurrent callers use TryTake and
        ''' Add, and the purge in Get relies on its default first-in, first-out queue order.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "LoginSession"

        ''' <summary>
        ''' Default indexer, so api(id) works. It is True only when exactly one cached item has this
        ''' CacheItemID, so zero matches or duplicates give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal DBUserID As Integer? = Nothing) As CacheItem
            'Returns cached data or calls SQL to return data if not present in cache or requires a refresh
            'Set AppriseSilentValues global variable
            'If MasterData is empty then it fills it
            ' and adds MasterData to listCache
            ' and finalises cache object so data can be interrogated for success or failure

            Dim currentItem As New CacheItem(DBUserID:=DBUserID)
            Const procedureName As String = "usp_Permissions_GetLoginSession"

            ' Updated on every call, including cache hits.
            RENNONOR.LastActivityDateTime = System.DateTime.Now

            Try
                'Remove items with expired cache
                For n = 1 To CacheItemList.Count
                    ' Each pass takes the oldest entry from the front and re-adds it at the back
                    ' only if it has not yet expired. Because Count is read once before the loop,
                    ' each item is visited once when no other thread changes the list meanwhile.
                    Dim i As CacheItem = Nothing
                    If CacheItemList.TryTake(i) AndAlso i.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(i)
                Next

                'Find cached object
                For Each i In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Items are scanned with the latest expiry first, so when several share the
                    ' DBUserID, the longest-living one is reused. Both branches apply the same
                    ' DBUserID test.
                    If i.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(i.DBUserID, DBUserID) Then
                            currentItem = i
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(i.DBUserID, DBUserID) Then
                            currentItem = i
                            Exit For
                        End If
                    End If
                Next

                ' Reached on a miss, where currentItem is still the new object built above, or
                ' when a matched item holds no MasterData. In either case a full database load
                ' follows.
                If currentItem.MasterData Is Nothing Then

                    'CacheItem
                    currentItem.CacheItemID = System.DateTime.Now.Ticks
                    currentItem.ProcName = procedureName
                    currentItem.RootName = "LoginSession"
                    currentItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, cache expiry and row limit come from RENNONOR.DataLayer settings
                    ' for this procedure's DBProcData value.
                    currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetLoginSession)
                    currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetLoginSession)
                    currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetLoginSession)

                    'Full refresh
                    Dim conn As New Connection
                    Dim adapter As New SqlDataAdapter
                    Dim dtMasterData As New DataTable
                    Dim returnMessage As String = Nothing
                    Dim startTicks As Long = System.DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so this stored
                    ' list and the parameters added to the command below are separate instances.
                    ' This matters because an SqlParameter can belong to only one parameter
                    ' collection.
                    currentItem.Parameters = currentItem.SQLParameters

                    Try

                        ' Shown only when database work happens, yet the outer Finally hides it on
                        ' every call, cache hits included.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        Dim cmd As New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = currentItem.QueryTimeout,
                                .CommandText = currentItem.ProcName
                            }

                        'Add parameters to command
                        cmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads rows, and EndLoadData restores them.
                        dtMasterData.BeginLoadData()
                        adapter.Fill(dtMasterData)
                        dtMasterData.EndLoadData()

                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set
                        ' and only the first 500 rows are kept. If MaxRows is Nothing, the
                        ' comparison yields Nothing, which If treats as False, so the rows are not
                        ' truncated.
                        If dtMasterData.Rows.Count > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            dtMasterData = dtMasterData.AsEnumerable().Take(currentItem.MaxRows.Value).CopyToDataTable()
                        End If

                        ' The item is cached only after the fill succeeds, so a failed load leaves
                        ' nothing in CacheItemList and the next call queries again.
                        currentItem.MasterData = dtMasterData

                        ' Add item
                        CacheItemList.Add(currentItem)

                        ' Finalise takes the start ticks and any caught exception. A SqlException
                        ' goes in the last argument and any other exception in the one before it.
                        currentItem.Finalise(returnMessage, startTicks, Nothing, Nothing, Nothing)

                    Catch ex As SqlException
                        currentItem.Finalise(returnMessage, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        currentItem.Finalise(returnMessage, startTicks, Nothing, ex, Nothing)
                    Finally

                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' A failed load returns the unsuccessful item at once, skipping the max-rows
                    ' handler.
                    If Not currentItem.Success Then
                        Return currentItem
                    End If

                End If

                ' Runs for both fresh and cached items, so every read of a truncated result
                ' notifies RENNONOR.HandleDALIsMaxRows.
                If currentItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)
                End If

                Return currentItem

            Finally

                ' Release SQL hour glass
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Writes a login session and returns a ProcResult whose ReturnValue holds the DBUserID
        ''' that the procedure passes back.
        ''' </summary>
        Public Function Save(
            ByVal DBUserID? As Integer, ByVal HasExpired As Boolean, ByVal ProcessID? As Integer, ByVal MachineName As String
            ) As ProcResult

            ' Creates ProcResult and calls SQL to run usp_Permissions_SaveLoginSession
            ' returns ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim returnMessage As String = Nothing
            Dim saveResult As ProcResult

            RENNONOR.LastActivityDateTime = System.DateTime.Now

            Try
                'Create params with parameter helper
                parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                parameters.Add(ParameterHelper.CreateParameter("HasExpired", SqlDbType.Bit, ParameterDirection.Input, HasExpired))
                parameters.Add(ParameterHelper.CreateParameter("ProcessID", SqlDbType.Int, ParameterDirection.Input, ProcessID))
                parameters.Add(ParameterHelper.CreateParameter("MachineName", SqlDbType.VarChar, ParameterDirection.Input, MachineName))

                saveResult = New ProcResult With {
                        .ProcName = "usp_Permissions_SaveLoginSession",
                        .RootName = "LoginSession",
                        .Parameters = parameters,
                        .ProcType = ProcType.Save,
                        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    }

                ' The hourglass is shown after the parameters are built. The outer Finally hides
                ' it even if parameter creation throws.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn = New Connection
                Dim cmd As SqlCommand
                Dim startTicks = System.DateTime.Now.Ticks

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Save login session
                    cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveLoginSession),
                            .CommandText = saveResult.ProcName
                        }
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    ' A DBNull output raises an exception that the general Catch below turns into
                    ' a failed ProcResult.
                    If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        Throw New System.Exception("No value was returned for DBUserID")
                    Else
                        saveResult.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Integer?)
                    End If

                    saveResult.Finalise(returnMessage, startTicks, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    saveResult.Finalise(returnMessage, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    saveResult.Finalise(returnMessage, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Runs whether the save succeeded or failed, so related cached data is expired
                    ' on every attempt.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Tidy up
                    conn?.CloseConn()
                    conn.Dispose()

                End Try

                Return saveResult

            Finally

                ' Release SQL hour glass
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
