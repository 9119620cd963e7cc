Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.GeneralHelpers

Namespace Silos.ContactLog_ActionList
''' <summary>
''' Keeps stored-procedure result tables for ContactLog_ActionList in memory, keyed by the filter
''' arguments they were loaded with. Get serves a matching unexpired item or runs the proc and adds
''' the new item to the list.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item has this id. No match or a duplicate id both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        Me.CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Me.CacheName = "ContactLog_ActionList"
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Steps in order: build a candidate item, drop expired items, look for a cached match, run the
    ''' proc on a miss, then narrow the rows with ApplyLinq. Failures inside the query block come
    ''' back in the result through Finalise instead of being thrown.
    ''' </summary>
    Public Function [Get](
            Optional ActionByUID As Integer? = Nothing,
            Optional ActionFilterID As Integer? = Nothing,
            Optional ClientID As Integer? = Nothing,
            Optional Subject As String = Nothing,
            Optional SupplierID As Integer? = Nothing
            ) As CacheItem

        ' The candidate carries the requested filters. It survives only when the search below
        ' finds no match, and then its MasterData decides whether the proc runs.
        Dim result As CacheItem = New CacheItem(
            ActionByUID,
            ActionFilterID,
            ClientID,
            Subject,
            SupplierID
            )
        Dim errorMsg As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Spin through the list removing any items that have expired
            Dim itemCount As Integer = CacheItemList.Count
            ' Each item present at the start is taken once and put back only if unexpired.
            ' Bounding the loop by the starting count keeps re-added items from being checked
            ' again. The loop stops early if another thread empties the list.
            For i As Integer = 1 To itemCount
                Dim itemToCheck As CacheItem = Nothing
                If Not CacheItemList.TryTake(itemToCheck) Then Exit For
                If itemToCheck.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itemToCheck)
            Next

            ' Latest expiry first, so the most recently loaded match wins.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated item holds only the first MaxRows rows of its query, so only
                ' identical filters can reuse it. An item loaded for ClientID 5 cannot serve
                ' ClientID 5 with SupplierID 7, because rows for supplier 7 may lie past the cut.
                If item.IsMaxRows Then
                    If ExactMatch(item.ActionByUID, ActionByUID) AndAlso
                       ExactMatch(item.ActionFilterID, ActionFilterID) AndAlso
                       ExactMatch(item.ClientID, ClientID) AndAlso
                       ExactMatch(item.Subject, Subject) AndAlso
                       ExactMatch(item.SupplierID, SupplierID) Then
                        result = item
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    ' A complete item loaded with a filter left as Nothing holds rows for every
                    ' value of that filter, so it can serve a request for any value. For example,
                    ' an item with ClientID Nothing serves ClientID 5, and ApplyLinq narrows the
                    ' rows afterwards.
                    If item.ActionByUID IsNot Nothing _
                       AndAlso
                       Not ExactMatch(item.ActionByUID, ActionByUID) Then
                        Continue For
                    End If
                    ' ActionFilterID always needs an exact match, because ApplyLinq is not given
                    ' it.
                    If Not ExactMatch(item.ActionFilterID, ActionFilterID) Then Continue For
                    If item.ClientID IsNot Nothing _
                       AndAlso
                       Not ExactMatch(item.ClientID, ClientID) Then
                        Continue For
                    End If
                    If item.Subject IsNot Nothing _
                       AndAlso
                       Not ExactMatch(item.Subject, Subject) Then
                        Continue For
                    End If
                    If item.SupplierID IsNot Nothing _
                       AndAlso
                       Not ExactMatch(item.SupplierID, SupplierID) Then
                        Continue For
                    End If
                    result = item
                    Exit For
                End If
            Next

            ' Items enter the list only after MasterData is set, so a cache hit skips the query.
            If result.MasterData Is Nothing Then

                ' The tick count becomes the item id. Two items created in the same tick would
                ' share an id, and CacheExists gives False for both.
                result.CacheItemID = DateTime.Now.Ticks
                result.ProcName = "usp_GetContactLog_ActionList"
                result.RootName = "ContactLog_ActionList"
                result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContactLog_ActionList)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContactLog_ActionList)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContactLog_ActionList)

                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim sw As Long = DateTime.Now.Ticks

                result.Parameters = result.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                        }

                    cmd.Parameters.AddRange(result.SQLParameters.ToArray())
                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, the first 500 are kept and the item
                    ' is flagged IsMaxRows. The flag limits later reuse to exact matches and fires
                    ' the handler below.
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt

                    ' Only a loaded table is cached. An exception before this line leaves the list
                    ' unchanged.
                    CacheItemList.Add(result)

                    result.Finalise(errorMsg, sw, Nothing, Nothing, Nothing)

                Catch ex As SqlClient.SqlException
                    result.Finalise(errorMsg, sw, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(errorMsg, sw, Nothing, ex, Nothing)
                Finally
                    ' Runs on success and failure alike: the connection is closed and the adapter
                    ' disposed.
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed query returns the item as Finalise left it, without filtering or the
                ' max-rows handler.
                If result.Success = False Then Return result

            End If

            ' Fires for a freshly truncated table and for a truncated item served from cache.
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            Return result.ApplyLinq(
                ActionByUID,
                ClientID,
                Subject,
                SupplierID
                )

        Finally
            ' Runs on every path, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace
