' Gives cached read access and uncached save and delete access to database user roles through
' stored procedures. Get first drops expired entries from a shared thread-safe collection, then
' reuses a stored table whose filter flags fit the request; otherwise it runs the read procedure,
' caps the rows at a configured maximum, stores the table and filters it for the caller. Save and
' Delete run their procedures directly and then call CacheExpiry in a Finally block, whatever the
' outcome. Each public call stamps RENNONOR.LastActivityDateTime, and the optional hide-hourglass
' callback is invoked in Finally.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.DBUserRole
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A BlockingCollection is backed by a FIFO queue by default, so items taken and re-added move
    ''' to the back.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUserRole"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one entry has this id; two entries sharing an id give False, like no
    ''' entry at all.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional IsNotSQLRole As Boolean = False, Optional IsNotSystem As Boolean = False, Optional IsUserDefined As Boolean = False) As CacheItem
        ' Holds the request's flags with no MasterData; it stays the result unless the search
        ' below replaces it, which is how a cache miss is detected at 56.
        Dim cached As CacheItem = New CacheItem(IsNotSQLRole, IsNotSystem, IsUserDefined)
        Dim errMsg As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            'Expire all time lapsed cache entries
            For pass As Int32 = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            'Now try and find a match in what's left
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated table lacks rows that other filters might need, so it is reused only
                ' when all three flags match through ExactMatch.
                If item.IsMaxRows Then
                    If item.IsNotSQLRole.ExactMatch(CType(IsNotSQLRole, Boolean?)) AndAlso item.IsNotSystem.ExactMatch(CType(IsNotSystem, Boolean?)) AndAlso item.IsUserDefined.ExactMatch(CType(IsUserDefined, Boolean?)) Then
                        cached = item
                        Exit For
                    End If
                Else
                    ' An untruncated entry fits when none of its True flags conflicts with the
                    ' request. Entry (False, False, False) fits any request and ApplyLinq narrows
                    ' it; entry (True, False, False) is skipped for a request with IsNotSQLRole
                    ' False.
                    If item.IsNotSQLRole AndAlso item.IsNotSQLRole <> IsNotSQLRole Then
                        Continue For
                    End If
                    If item.IsNotSystem AndAlso item.IsNotSystem <> IsNotSystem Then
                        Continue For
                    End If
                    If item.IsUserDefined AndAlso item.IsUserDefined <> IsUserDefined Then
                        Continue For
                    End If
                    cached = item
                    Exit For
                End If
            Next
            If cached.MasterData Is Nothing Then
                ' The current tick count becomes the id, so ids depend on load time and not on the
                ' flags.
                cached.CacheItemID = DateTime.Now.Ticks
                cached.ProcName = "usp_Permissions_GetDBUserRole"
                cached.RootName = "DBUserRole"
                cached.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ' Timeout, expiry minutes and row cap are looked up per procedure from the data
                ' layer.
                cached.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole)
                cached.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole)
                cached.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole)

                Dim conn As New Framework.Connection
                Dim command As SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Int64 = DateTime.Now.Ticks
                cached.Parameters = cached.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    command = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cached.QueryTimeout,
                        .CommandText = cached.ProcName
                    }
                    command.Parameters.AddRange(cached.SQLParameters.ToArray)
                    adapter.SelectCommand = command
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount As Int32 = dt.Rows.Count
                    ' MaxRows is nullable; when it has no value the comparison yields Nothing,
                    ' which If treats as False, so nothing is cut. With MaxRows 500 and 620 rows,
                    ' only the first 500 are kept and IsMaxRows is set.
                    If rowCount > cached.MaxRows Then
                        cached.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cached.MaxRows.Value).CopyToDataTable
                    End If
                    cached.MasterData = dt
                    ' Only a successful fill is stored; a failed load never enters the cache and
                    ' is returned unfiltered at 105.
                    CacheItemList.Add(cached)
                    cached.Finalise(errMsg, startTicks)
                Catch SqlExcep As SqlException
                    cached.Finalise(errMsg, startTicks, , , SqlExcep)
                Catch ex As Exception
                    cached.Finalise(errMsg, startTicks, , ex)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose() 'CA2000
                    adapter.Dispose() 'CA2000
                End Try

                If Not cached.Success Then Return cached
            End If

            ' The handler fires both for fresh loads and for reused truncated entries.
            If cached.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cached)

            ' The result of ApplyLinq with the request's flags is returned rather than the stored
            ' entry itself.
            Return cached.ApplyLinq(IsNotSQLRole, IsNotSystem, IsUserDefined)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Returns a ProcResult instead of throwing; database and other errors are recorded through
    ''' Finalise.
    ''' </summary>
    Public Function Save(UserRoleID As Int32?, UserRoleName As String) As ProcResult
        Dim parameters = New List(Of SqlParameter)
        Dim errMsg As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' InputOutput so the procedure can send the role id back, read at 146.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.InputOutput, UserRoleID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserRoleName", SqlDbType.VarChar, ParameterDirection.Input, UserRoleName))
            Dim result As New ProcResult With {
                .ProcName = "usp_Permissions_SaveDBUserRole",
                .RootName = "DBUserRole",
                .Parameters = parameters,
                .ProcType = DAL.Constants.Enums.ProcType.SAVE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim command As SqlCommand
            Dim startTicks As Int64 = DateTime.Now.Ticks
            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                command = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUserRole),
                    .CommandText = result.ProcName
                }
                command.Parameters.AddRange(parameters.ToArray)
                command.ExecuteNonQuery()
                ' A null id is turned into an exception, which the general Catch at 150 records in
                ' the result.
                If command.Parameters("@UserRoleID").Value Is DBNull.Value Then Throw New Exception("No value was returned for UserRoleID")
                result.ReturnValue = CType(command.Parameters("@UserRoleID").Value, Int32?)
                result.Finalise(errMsg, startTicks)
            Catch SqlExcep As SqlException
                result.Finalise(errMsg, startTicks, , , SqlExcep)
            Catch ex As Exception
                result.Finalise(errMsg, startTicks, , ex)
            Finally
                ' In Finally so related cache entries expire even when the save failed, so later
                ' reads do not rely on data the write may have changed.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose() 'CA2000
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Returns a ProcResult instead of throwing; failures are recorded through Finalise.
    ''' </summary>
    Public Function Delete(UserRoleID As Int32?) As ProcResult
        Dim parameters = New List(Of SqlParameter)
        Dim errMsg As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Input only, since the delete procedure's output is not read.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            Dim result As New ProcResult With {
                .ProcName = "usp_Permissions_DeleteDBUserRole",
                .RootName = "DBUserRole",
                .Parameters = parameters,
                .ProcType = DAL.Constants.Enums.ProcType.DELETE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim command As SqlCommand
            Dim startTicks As Int64 = DateTime.Now.Ticks
            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                command = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_DeleteDBUserRole),
                    .CommandText = result.ProcName
                }
                command.Parameters.AddRange(parameters.ToArray)
                command.ExecuteNonQuery()
                result.Finalise(errMsg, startTicks)
            Catch SqlExcep As SqlException
                result.Finalise(errMsg, startTicks, , , SqlExcep)
            Catch ex As Exception
                result.Finalise(errMsg, startTicks, , ex)
            Finally
                ' Expiry runs whether or not the delete succeeded, as in Save.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose() 'CA2000
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
