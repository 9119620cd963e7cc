' Serves full-access user-role security lookups through an in-memory cache in front of a stored
' procedure. Get first drops expired entries from the shared BlockingCollection. It then reuses a
' cached entry whose SecurityGroupID and UserRoleID both exactly match the arguments. On a miss it
' opens a connection with the credentials given at construction, fills a DataTable, trims it to
' the configured row cap, caches the item and finalises it. The hourglass and max-rows callbacks
' run only if set, and the hourglass is hidden on every return.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Silos.DBUserRoleSecurity_IsFullAccess

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "ICacheEnabled"

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUserRoleSecurity_IsFullAccess"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one item has this ID, so two items with the same ID give
            ' False, and each call scans the whole collection.
            Return CacheItemList.Where(Function(i) i.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal SecurityGroupID As Integer? = Nothing, Optional ByVal UserRoleID As Integer? = Nothing) As CacheItem

        Dim item As New CacheItem(SecurityGroupID, UserRoleID)

        Dim errID As String = Nothing
        LastActivityDateTime = Date.Now
        Try

            ' The bound is read once, and each pass takes one item and re-adds it at the back only
            ' if its expiry is still in the future. Every original item is visited once, and any
            ' item expiring at or before now is dropped.
            For n = 1 To CacheItemList.Count
                Dim gridItem As CacheItem = Nothing
                If CacheItemList.TryTake(gridItem) AndAlso gridItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(gridItem)
            Next

            ' With duplicate matches, the entry that expires last wins.
            For Each cacheItem In CacheItemList _
                .OrderByDescending(Function(i) i.ExpiryDateTime)
                ' Both branches apply the same two exact matches, so a capped entry is reused
                ' exactly like a full one.
                If cacheItem.IsMaxRows Then
                    If cacheItem.SecurityGroupID.ExactMatch(SecurityGroupID) AndAlso cacheItem.UserRoleID.ExactMatch(UserRoleID) Then
                        item = cacheItem
                        Exit For
                    End If
                Else
                    If cacheItem.SecurityGroupID.ExactMatch(SecurityGroupID) Then
                        If cacheItem.UserRoleID.ExactMatch(UserRoleID) Then
                            item = cacheItem
                            Exit For
                        End If
                    End If
                End If

            Next

            ' Items are cached only after MasterData is set, so this branch runs only when no
            ' cached entry matched.
            If item.MasterData Is Nothing Then

                ' The ID comes from the clock's ticks, so two misses in the same tick share an ID
                ' and CacheExists then returns False for it.
                item.CacheItemID = Date.Now.Ticks
                item.ProcName = "usp_Permissions_GetDBUserRoleSecurity_IsFullAccess"
                item.RootName = "DBUserRoleSecurity_IsFullAccess"
                item.PerformanceLogThreshold = DataLayer.PerformanceLogThreshold
                item.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity_IsFullAccess)
                item.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity_IsFullAccess)
                item.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity_IsFullAccess)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim sqlDa As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim sw As Long = Date.Now.Ticks
                ' SQLParameters creates new objects on each read, so the stored list and the
                ' command's list are separate and no parameter sits in two collections.
                item.Parameters = item.SQLParameters

                Try

                    ShowDALHourGlass?.Invoke()

                    conn.OpenConn(
                    _appDbCredentials.Server,
                    _appDbCredentials.Database,
                    _appDbCredentials.UserName,
                    _appDbCredentials.Password)

                    cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = item.QueryTimeout,
                    .CommandText = item.ProcName}

                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                    sqlDa.SelectCommand = cmd

                    dataTable.BeginLoadData()

                    sqlDa.Fill(dataTable)

                    dataTable.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                    ' the first 500 rows are kept.
                    If dataTable.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dataTable = dataTable _
                            .AsEnumerable() _
                            .Take(item.MaxRows) _
                            .CopyToDataTable()
                    End If

                    item.MasterData = dataTable

                    ' The item is cached before Finalise, and only when the fill succeeded; an
                    ' exception before this line leaves it uncached.
                    CacheItemList.Add(item)

                    ' A general exception goes in the fourth argument and a SqlException in the
                    ' fifth.
                    item.Finalise(errID, sw, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    item.Finalise(errID, sw, Nothing, Nothing, ex)
                Catch ex As Exception
                    item.Finalise(errID, sw, Nothing, ex, Nothing)
                Finally
                    ' Runs on success and failure alike, releasing the connection and adapter.
                    conn?.CloseConn()
                    conn.Dispose()
                    sqlDa.Dispose()
                End Try

                ' A failed load returns here without firing the max-rows callback.
                If Not item.Success Then
                    Return item
                End If

            End If

            ' The capped flag is stored on the cached item, so the callback also fires on later
            ' cache hits.
            If item.IsMaxRows Then
                HandleDALIsMaxRows?.Invoke(item)
            End If

            Return item

        Finally
            ' Also runs for cache hits, where the hourglass was never shown.
            HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
