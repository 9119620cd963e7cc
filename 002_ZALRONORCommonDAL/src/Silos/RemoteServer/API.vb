' Serves remote server records through an in-memory cache and writes changes back through stored
' procedures. Get first drops expired entries and then looks for a cached result set that covers
' the requested RemoteServerID and ServerTypeID. Only on a miss does it run
' usp_System_GetRemoteServer, trim the rows to the configured maximum and add the new entry to
' CacheItemList. On success the entry is passed through CacheItem.ApplyLinq, which builds a fresh
' item and table holding only the matching rows. Save and Delete run their procedures on a new
' connection and then call CacheExpiry, which clears the list held by
' RENNONOR.DataLayer.RemoteServer so the next Get reloads from the database.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers

Namespace Silos.RemoteServer

Public Class API
    ''' <summary>
    ''' Credentials for every connection opened by Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by all Get calls on this instance; BlockingCollection lets items be taken and
    ''' re-added without extra locking.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RemoteServer"

    ''' <summary>
    ''' Default property, so api(id) is True only when exactly one cached entry has that
    ''' CacheItemID; zero or two matches give False. IDs are the tick values assigned at fetch time.
    ''' </summary>
    Public Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A parameter left as Nothing puts no filter on that column, both in the procedure call and in
    ''' ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional RemoteServerID? As Integer = Nothing, Optional ServerTypeID? As Integer = Nothing) As CacheItem
        ' Starts as a miss, an item with no MasterData whose keys feed SQLParameters if the
        ' database has to be queried.
        Dim cacheItemToReturn As New CacheItem(RemoteServerID, ServerTypeID)
        Dim errorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Tidy up expired cache items.
            For i As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                ' The loop runs once per item counted at the start, taking each item and putting
                ' back only the unexpired ones; TryTake fails if the list was emptied meanwhile,
                ' for example by a Save, so the loop stops early.
                If Not CacheItemList.TryTake(takenItem) Then Exit For
                If takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
            Next

            'Check to see whether cacheitem already exists. (Should only return 1 item)
            For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                'If we are utilising MaxRows and the cached item returns maxrows, we will return a cacheItem based on the cache key. (No Linq)
                If existingItem.IsMaxRows Then
                    ' A truncated entry holds only part of the data, so it can serve only a
                    ' request whose two keys exactly match its own.
                    If GeneralHelpers.ExactMatch(existingItem.RemoteServerID, RemoteServerID) AndAlso
                       GeneralHelpers.ExactMatch(existingItem.ServerTypeID, ServerTypeID) Then
                        ' The list is walked by descending expiry, so the freshest matching entry
                        ' wins.
                        cacheItemToReturn = existingItem
                        Exit For
                    End If
                Else
                    ' A complete entry covers the request when each of its keys is unset or equal
                    ' to the requested one; e.g. an entry loaded with (Nothing, 2) serves a
                    ' request for (5, 2), and ApplyLinq later narrows it to server 5.
                    If Not existingItem.RemoteServerID.HasValue OrElse
                       GeneralHelpers.ExactMatch(existingItem.RemoteServerID, RemoteServerID) Then
                    Else
                        Continue For
                    End If
                    If Not existingItem.ServerTypeID.HasValue OrElse
                       GeneralHelpers.ExactMatch(existingItem.ServerTypeID, ServerTypeID) Then
                    Else
                        Continue For
                    End If
                    cacheItemToReturn = existingItem
                    Exit For
                End If
            Next

            'There is no valid cache entry. Fetch from database.
            If cacheItemToReturn.MasterData Is Nothing Then
                ' The current tick count becomes the id that CacheExists looks up.
                cacheItemToReturn.CacheItemID = DateTime.Now.Ticks
                cacheItemToReturn.ProcName = "usp_System_GetRemoteServer"
                cacheItemToReturn.RootName = "RemoteServer"

                cacheItemToReturn.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ' The timeout, cache lifetime and row cap are looked up per procedure from the
                ' data layer settings.
                cacheItemToReturn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServer)
                cacheItemToReturn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServer)
                cacheItemToReturn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServer)

                Dim lp_Conn As New Connection
                Dim lp_Comm As SqlCommand
                Dim lp_Adapter As New SqlDataAdapter()
                Dim lp_DT_Results As New DataTable
                Dim lp_startTime As Long = DateTime.Now.Ticks

                ' SQLParameters builds a new list on every read, so the parameters stored here and
                ' those added to the command at 94 are separate objects; a SqlParameter cannot sit
                ' in two collections.
                cacheItemToReturn.Parameters = cacheItemToReturn.SQLParameters

                Try
                    ' The hourglass is shown only on a cache miss, but the outer Finally hides it
                    ' on every call.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    lp_Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    lp_Comm = New SqlCommand
                    lp_Comm.Connection = lp_Conn.Conn
                    lp_Comm.CommandType = CommandType.StoredProcedure
                    lp_Comm.CommandTimeout = cacheItemToReturn.QueryTimeout
                    lp_Comm.CommandText = cacheItemToReturn.ProcName
                    lp_Comm.Parameters.AddRange(cacheItemToReturn.SQLParameters.ToArray)
                    lp_Adapter.SelectCommand = lp_Comm

                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads the rows.
                    lp_DT_Results.BeginLoadData()
                    lp_Adapter.Fill(lp_DT_Results)
                    lp_DT_Results.EndLoadData()

                    'If MaxRows is not being handled in the query, we check to see whether number of returned rows has exceeded and subset to configure MaxRows.
                    If lp_DT_Results.Rows.Count > cacheItemToReturn.MaxRows Then
                        ' With a MaxRows of Nothing the comparison yields Nothing and the branch
                        ' is skipped. With MaxRows 500 and 620 rows returned, IsMaxRows becomes
                        ' True and the first 500 rows are kept.
                        cacheItemToReturn.IsMaxRows = True
                        lp_DT_Results = lp_DT_Results.AsEnumerable.Take(cacheItemToReturn.MaxRows.Value).CopyToDataTable
                    End If

                    ' Once MasterData is set, later Get calls can treat this entry as a hit.
                    cacheItemToReturn.MasterData = lp_DT_Results

                    'Add the CacheItem into the CacheItemList
                    CacheItemList.Add(cacheItemToReturn)
                    ' The item is added to the cache before Finalise; the Success flag read at 123
                    ' is checked only after one of the Finalise calls on this path.
                    cacheItemToReturn.Finalise(errorMessage, lp_startTime)

                Catch ex_SQL As SqlException
                    'Handle SQLException
                    cacheItemToReturn.Finalise(errorMessage, lp_startTime, Nothing, Nothing, ex_SQL)
                Catch ex As Exception
                    cacheItemToReturn.Finalise(errorMessage, lp_startTime, Nothing, ex)
                Finally
                    ' The connection and adapter are released whether or not the fill worked.
                    If lp_Conn IsNot Nothing Then lp_Conn.CloseConn()
                    lp_Conn.Dispose()
                    lp_Adapter.Dispose()
                End Try
                If Not cacheItemToReturn.Success Then
                    ' A failed fetch is returned as is, skipping the MaxRows callback and
                    ' ApplyLinq.
                    Return cacheItemToReturn
                End If
            End If

            If cacheItemToReturn.IsMaxRows Then
                ' Runs for both freshly fetched and cached truncated results.
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemToReturn)
            End If

            'Apply Linq where necessary here, using params to handle and return required data from child.
            'If RemoteServerID is null then we get all for the given nullable values provided.
            Return cacheItemToReturn.ApplyLinq(RemoteServerID, ServerTypeID)
        Finally
            ' Runs on every path, including early returns and cache hits.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' RemoteServerID is both sent and read back; whatever the procedure leaves in it becomes the
    ''' result's ReturnValue.
    ''' </summary>
    Public Function Save(AdminName As String, _
                         DisplayName As String, _
                         EmailSignature As String, _
                         IsSecure As Boolean, _
                         LoginPassword As String, _
                         Port? As Integer, _
                         RemoteServerID? As Integer, _
                         RootFolder As String, _
                         ServerName As String, _
                         ServerTypeID? As Integer, _
                         UNCFolder As String, _
                         UserName As String) As ProcResult

        Dim lp_Params As New List(Of SqlParameter)
        Dim errorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            lp_Params.Add(ParameterHelper.CreateParameter("AdminName", SqlDbType.VarChar, ParameterDirection.Input, AdminName))
            lp_Params.Add(ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
            lp_Params.Add(ParameterHelper.CreateParameter("EmailSignature", SqlDbType.VarChar, ParameterDirection.Input, EmailSignature))
            lp_Params.Add(ParameterHelper.CreateParameter("IsSecure", SqlDbType.Bit, ParameterDirection.Input, IsSecure))
            lp_Params.Add(ParameterHelper.CreateParameter("LoginPassword", SqlDbType.VarChar, ParameterDirection.Input, LoginPassword))
            lp_Params.Add(ParameterHelper.CreateParameter("Port", SqlDbType.Int, ParameterDirection.Input, Port))
            ' InputOutput so the procedure can write the saved row's id back into this parameter.
            lp_Params.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.InputOutput, RemoteServerID))
            lp_Params.Add(ParameterHelper.CreateParameter("RootFolder", SqlDbType.VarChar, ParameterDirection.Input, RootFolder))
            lp_Params.Add(ParameterHelper.CreateParameter("ServerName", SqlDbType.VarChar, ParameterDirection.Input, ServerName))
            lp_Params.Add(ParameterHelper.CreateParameter("ServerTypeID", SqlDbType.Int, ParameterDirection.Input, ServerTypeID))
            lp_Params.Add(ParameterHelper.CreateParameter("UNCFolder", SqlDbType.VarChar, ParameterDirection.Input, UNCFolder))
            lp_Params.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))

            ' The ProcResult carries the procedure name, parameters and type that Finalise records
            ' with the outcome.
            Dim lp_ProcResult As New ProcResult With _
            {
              .ProcName = "usp_System_SaveRemoteServer",
              .RootName = "RemoteServer",
              .Parameters = lp_Params,
              .ProcType = Enums.ProcType.SAVE,
              .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim lp_Conn As New Connection
            Dim lp_Comm As SqlCommand
            Dim lp_startTime As Long = DateTime.Now.Ticks

            Try
                lp_Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                lp_Comm = New SqlCommand
                lp_Comm.Connection = lp_Conn.Conn
                lp_Comm.CommandType = CommandType.StoredProcedure
                lp_Comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveRemoteServer)
                lp_Comm.CommandText = lp_ProcResult.ProcName
                lp_Comm.Parameters.AddRange(lp_Params.ToArray)
                lp_Comm.ExecuteNonQuery()

                ' A DBNull id is treated as failure; the thrown Exception lands in the general
                ' Catch, so Finalise records it instead of it escaping.
                If lp_Comm.Parameters("@RemoteServerID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for RemoteServerID")
                Else
                    ' DirectCast to Integer? accepts the boxed Integer that the output parameter
                    ' holds.
                    lp_ProcResult.ReturnValue = DirectCast(lp_Comm.Parameters("@RemoteServerID").Value, Integer?)
                End If

                lp_ProcResult.Finalise(errorMessage, lp_startTime)
            Catch ex_SQL As SqlException
                'Handle SQLException
                lp_ProcResult.Finalise(errorMessage, lp_startTime, Nothing, Nothing, ex_SQL)
            Catch ex As Exception
                lp_ProcResult.Finalise(errorMessage, lp_startTime, Nothing, ex)
            Finally
                ' The cache is cleared in Finally, so it is emptied even when the procedure
                ' failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If lp_Conn IsNot Nothing Then lp_Conn.CloseConn()
                lp_Conn.Dispose()
            End Try

            Return lp_ProcResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as Save, with a single input and no value read back.
    ''' </summary>
    Public Function Delete(RemoteServerID? As Integer) As ProcResult
        Dim lp_Params As New List(Of SqlParameter)
        Dim errorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            lp_Params.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.Input, RemoteServerID))

            Dim lp_ProcResult As New ProcResult With _
            {
              .ProcName = "usp_System_DeleteRemoteServer",
              .RootName = "RemoteServer",
              .Parameters = lp_Params,
              .ProcType = Enums.ProcType.DELETE,
              .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim lp_Conn As New Connection
            Dim lp_Comm As SqlCommand
            Dim lp_startTime As Long = DateTime.Now.Ticks

            Try
                lp_Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                lp_Comm = New SqlCommand
                lp_Comm.Connection = lp_Conn.Conn
                lp_Comm.CommandType = CommandType.StoredProcedure
                lp_Comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_DeleteRemoteServer)
                lp_Comm.CommandText = lp_ProcResult.ProcName
                lp_Comm.Parameters.AddRange(lp_Params.ToArray)
                lp_Comm.ExecuteNonQuery()

                lp_ProcResult.Finalise(errorMessage, lp_startTime)
            Catch ex_SQL As SqlException
                'Handle SQLException
                lp_ProcResult.Finalise(errorMessage, lp_startTime, Nothing, Nothing, ex_SQL)
            Catch ex As Exception
                lp_ProcResult.Finalise(errorMessage, lp_startTime, Nothing, ex)
            Finally
                ' The cache is cleared in Finally, so it is emptied whether or not the delete
                ' succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                If lp_Conn IsNot Nothing Then lp_Conn.CloseConn()
                lp_Conn.Dispose()
            End Try

            Return lp_ProcResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

End Namespace
