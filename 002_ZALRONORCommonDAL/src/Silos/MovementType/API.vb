' Loads movement types through a stored procedure and keeps the results as cache entries shared
' across calls. Get first drops expired entries. It then reuses the remaining entry with the
' latest expiry, or, when none is left, opens a connection with the stored credentials, fills a
' DataTable, caps it at the configured row limit and adds it to the list. The hourglass display
' and the max-rows handling go through optional RENNONOR delegates, each invoked only when it is
' assigned.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.MovementType
Public Class API

#Region " Private Objects "

    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Properties "

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "MovementType"

    ''' <summary>
    ''' Returns True only when exactly one entry has the ID, so both zero matches and duplicate
    ''' matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id
                    Select item).Count = 1
        End Get
    End Property

#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region " Class Methods "

    Public Function [Get]() As CacheItem
        Dim c As CacheItem = New CacheItem,
            strWhere As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'for each expired cacheitem in my list, remove it
            Dim taken As CacheItem = Nothing
            ' The loop count is taken once at the start. Because the collection's default store is
            ' a first-in first-out queue, the loop takes each entry once and puts back only those
            ' that expire in the future.
            For n As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then
                    CacheItemList.Add(taken)
                End If
            Next

            'now check for my item not existing or being expired based on the second order of the timestamp (ie get most recent of whatever remains in the list)
            For Each p As CacheItem In (From item As CacheItem In CacheItemList
                             Order By item.ExpiryDateTime Descending)
                ' Only the first entry in the ordering is used. If the list is empty, c remains a
                ' new CacheItem whose MasterData is Nothing, and that triggers a load.
                c = p
                Exit For
            Next

            'based on whether it has expired or not, populate it
            If c.MasterData Is Nothing Then

                ' The current tick count becomes the entry's ID, and CacheExists and similar
                ' lookups match on this value.
                c.CacheItemID = Date.Now.Ticks
                c.ProcName = "usp_GetMovementType"
                c.RootName = "MovementType"
                c.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                ' The timeout, expiry minutes and row limit all come from per-procedure settings
                ' held by the data layer.
                c.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovementType)
                c.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovementType)
                c.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovementType)

                Dim dbCon As New Framework.Connection,
                    dbCmd As SqlClient.SqlCommand,
                    da As New SqlClient.SqlDataAdapter,
                    dt As New DataTable,
                    queryStartTicks As Long = Date.Now.Ticks

                c.Parameters = c.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    dbCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    dbCmd = New SqlClient.SqlCommand With {
                        .Connection = dbCon.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = c.QueryTimeout,
                        .CommandText = c.ProcName
                    }
                    dbCmd.Parameters.AddRange(c.SQLParameters.ToArray())

                    da.SelectCommand = dbCmd

                    'prepare and execute the query
                    With dt
                        ' BeginLoadData suspends notifications and constraint checks while Fill
                        ' loads the rows, and EndLoadData turns them back on.
                        .BeginLoadData()
                        da.Fill(dt)
                        .EndLoadData()
                    End With

                    'handle maxrows logic
                    Dim rowCount = dt.Rows.Count
                    ' For example, if 1200 rows come back and MaxRows is 1000, the table keeps the
                    ' first 1000 rows and the entry is flagged. If MaxRows is Nothing, the
                    ' comparison is not True and no cap is applied.
                    If rowCount > c.MaxRows Then
                        c.IsMaxRows = True
                        dt = (From row In dt.AsEnumerable Take c.MaxRows.Value).CopyToDataTable()
                    End If
                    c.MasterData = dt
                    ' The entry joins the cache only after a successful fill, so a failed query
                    ' leaves nothing cached.
                    CacheItemList.Add(c)

                    c.Finalise(strWhere, queryStartTicks)
                Catch ex As SqlClient.SqlException
                    ' A SqlException is passed in a different argument position than other
                    ' exceptions, which lets Finalise tell the two kinds apart.
                    c.Finalise(strWhere, queryStartTicks, , , ex)
                Catch ex As Exception
                    c.Finalise(strWhere, queryStartTicks, , ex)
                Finally
                    dbCon?.CloseConn()
                    dbCon.Dispose()
                    da.Dispose()
                End Try

                ' A failed load returns early and skips the max-rows handler, while the outer
                ' Finally still hides the hourglass.
                If Not c.Success Then
                    Return c
                End If
            End If

            'interaction with an external processing interface to manage every DAL exception which returns MaxRows data
            If c.IsMaxRows Then
                ' This also runs when a reused cached entry carries the flag, so the handler can
                ' fire on calls that make no database trip.
                RENNONOR.HandleDALIsMaxRows?.Invoke(c)
            End If

            Return c

        Finally
            ' This runs on every exit path, including the early return on failure.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
