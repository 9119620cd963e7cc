' Reads and saves user-role security records through stored procedures, and keeps read results in
' an in-memory list of cache items shared by all calls on one API instance. Get first drops
' expired items, then reuses a cached item whose UserRoleSecurityID matches exactly. Only on a
' miss does it run the read procedure, cap the rows and add the result to the list. Save runs the
' save procedure with the ID as an in-out parameter, then calls CacheExpiry.ExpireSaveRelatedCache
' whether or not the save worked. Both methods stamp the last-activity time and call the
' hide-hourglass callback on every exit path.
Imports System.Collections.Concurrent

Namespace Silos.DBUserRoleSecurity
    Public Class API
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Holds every cached read result for this instance. Get removes expired entries here and
        ''' appends new reads, and CacheExists searches it.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserRoleSecurity"

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID. Either no match or a
        ''' duplicate ID gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional UserRoleSecurityID As Integer? = Nothing) As CacheItem
            ' Starts as an empty item keyed on the requested ID. If no cached item replaces it,
            ' its Nothing MasterData triggers the database read below.
            Dim resultItem = New CacheItem(UserRoleSecurityID)
            Dim procStatus As String = Nothing

            ' Set an activity
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' First remove all expired items
                For n = 1 To CacheItemList.Count
                    Dim ci As CacheItem = Nothing
                    If CacheItemList.TryTake(ci) AndAlso ci.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(ci)
                Next

                ' Then get the most recent cacheItem - should only be one at most
                For Each ci In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If ci.IsMaxRows Then
                        If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.UserRoleSecurityID, UserRoleSecurityID) Then
                            resultItem = ci
                            Exit For
                        End If
                    Else
                        If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(ci.UserRoleSecurityID, UserRoleSecurityID) Then
                            resultItem = ci
                            Exit For
                        End If
                    End If
                Next

                If resultItem.MasterData Is Nothing Then
                    ' The load-time tick count is the ID that CacheExists looks up.
                    resultItem.CacheItemID = DateTime.Now.Ticks
                    resultItem.ProcName = "usp_Permissions_GetDBUserRoleSecurity"
                    resultItem.RootName = "DBUserRoleSecurity"
                    ' The timeout, cache lifetime and row cap all come from per-procedure settings
                    ' keyed by the read procedure's enum value.
                    resultItem.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    resultItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)
                    resultItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)
                    resultItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)

                    Dim conn As New DAL.Framework.Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim sqlDa As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Int64 = DateTime.Now.Ticks

                    resultItem.Parameters = resultItem.SQLParameters()

                    Try
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Open the connection
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        ' Set up the command
                        sqlCmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = resultItem.QueryTimeout,
                            .CommandText = resultItem.ProcName
                        }

                        sqlCmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
                        sqlDa.SelectCommand = sqlCmd

                        ' Get the data
                        dt.BeginLoadData()
                        sqlDa.Fill(dt)
                        dt.EndLoadData()

                        ' Rows beyond MaxRows are dropped and the item is flagged. For example,
                        ' with MaxRows 500 and 620 rows returned, the first 500 are kept and
                        ' IsMaxRows is True. If MaxRows has no value, the comparison yields
                        ' Nothing and this branch is skipped.
                        If dt.Rows.Count > resultItem.MaxRows Then
                            resultItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
                        End If

                        resultItem.MasterData = dt

                        ' The item is added before Finalise, so only a fill that finished without
                        ' throwing is cached. An exception in OpenConn, Fill or the truncation
                        ' leaves the list unchanged.
                        CacheItemList.Add(resultItem)

                        resultItem.Finalise(procStatus, startTicks)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and all other errors are caught here and passed to Finalise
                        ' in different argument positions.
                        resultItem.Finalise(procStatus, startTicks, Nothing, Nothing, ex)
                    Catch ex2 As Exception
                        resultItem.Finalise(procStatus, startTicks, Nothing, ex2)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        sqlDa.Dispose()
                    End Try

                    ' A failed read returns at once and skips the max-rows callback. The outer
                    ' Finally still hides the hourglass.
                    If Not resultItem.Success Then Return resultItem
                End If

                ' This also fires for a cache hit whose data was capped when it was loaded.
                If resultItem.IsMaxRows Then ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)

                Return resultItem
            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Public Function Save(
            PermissionTypeID As Integer?,
            UserRoleSecurityID As Integer?) As DAL.Framework.ProcResult

            Dim sqlParams As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            Dim procStatus As String = Nothing

            ' Set an activity
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("PermissionTypeID", SqlDbType.Int, ParameterDirection.Input, PermissionTypeID))
                ' InputOutput lets the procedure write the record's ID back. That value is read
                ' from this parameter after ExecuteNonQuery.
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("UserRoleSecurityID", SqlDbType.Int, ParameterDirection.InputOutput, UserRoleSecurityID))

                ' Set up the ProcResult
                Dim procResult = New DAL.Framework.ProcResult With {
                    .ProcName = "usp_Permissions_SaveDBUserRoleSecurity",
                    .RootName = "DBUserRoleSecurity",
                    .Parameters = sqlParams,
                    .ProcType = DAL.Constants.Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

                ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New DAL.Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim startTicks As Int64 = DateTime.Now.Ticks

                Try
                    ' Open the connection
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    ' Set up the command
                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUserRoleSecurity),
                        .CommandText = procResult.ProcName
                    }

                    sqlCmd.Parameters.AddRange(sqlParams.ToArray)
                    sqlCmd.ExecuteNonQuery()

                    ' The lookup relies on CreateParameter naming this parameter
                    ' "@UserRoleSecurityID". A DBNull result becomes an exception, which the
                    ' general Catch below passes to Finalise, so procResult carries the failure
                    ' instead of a ReturnValue.
                    If sqlCmd.Parameters("@UserRoleSecurityID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for UserRoleSecurityID")
                    Else
                        procResult.ReturnValue = CType(sqlCmd.Parameters("@UserRoleSecurityID").Value, Integer?)
                    End If

                    procResult.Finalise(procStatus, startTicks)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(procStatus, startTicks, Nothing, Nothing, ex)
                Catch ex2 As Exception
                    procResult.Finalise(procStatus, startTicks, Nothing, ex2)
                Finally
                    ' Clean up the cache
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The cache expiry above runs before the connection is closed, on success and
                    ' failure alike.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                ' Returned on both the success path and the caught-failure path.
                Return procResult
            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
