' Serves the stocktake type list from an in-memory cache and calls usp_GetStocktakeType only when
' no live cached item exists. Get takes no filters. After purging expired items from
' CacheItemList, it reuses whichever remaining item expires last. Otherwise it loads a new table,
' caps it at MaxRows and adds it to the list. The cached instance itself is returned, so every
' caller shares its MasterData.
Namespace Silos.StocktakeType
Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Default property; True only when exactly one cached item has that id, the load-time ticks
    ''' set in Get.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim items As Integer = (From item In Me.CacheItemList Where item.CacheItemID = id).Count
            Return items = 1
        End Get
    End Property

    ''' <summary>
    ''' Shared across Get calls; items leave only when a later purge finds them expired.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeType"

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The new empty item is kept only when the cache is empty, and its Nothing MasterData then
    ''' triggers the load.
    ''' </summary>
    Public Function [Get]() As CacheItem
        Dim doc As New CacheItem()
        Dim failureReason As String = Nothing
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            'Remove all the cache items that have expired
            For n = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            'Find the most active (has records) document (because there's only 1 row to return) based on user input
            'Order by ExpiryDateTime descending because the most recent document is the one that's most likely to have been changed recently
            For Each currentDoc As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' With no filters, any live item can serve the call, so the first one in the
                ' ordering is taken.
                doc = currentDoc
                Exit For
            Next

            'Load document from the database
            If doc.MasterData Is Nothing Then

                ' These ticks become the id that CacheExists looks up.
                doc.CacheItemID = DateTime.Now.Ticks

                doc.ProcName = "usp_GetStocktakeType"
                doc.RootName = "StocktakeType"

                doc.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                doc.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeType)
                doc.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeType)
                ' When MaxRows is Nothing the comparison below yields Nothing and no rows are
                ' dropped.
                doc.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeType)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim beforeDate As Long = Date.Now.Ticks

                ' SQLParameters is read again for the command so that it gets its own parameter
                ' objects.
                doc.Parameters = doc.SQLParameters
                Try
                    ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlClient.SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = doc.QueryTimeout
                    cmd.CommandText = doc.ProcName
                    cmd.Parameters.AddRange(doc.SQLParameters.ToArray)


                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount As Integer = dt.Rows.Count
                    ' Example: MaxRows 50 and 70 rows gives IsMaxRows True and keeps the first 50.
                    If rowCount > doc.MaxRows Then
                        doc.IsMaxRows = True
                        dt = (From row In dt).Take(doc.MaxRows.Value).CopyToDataTable
                    End If
                    doc.MasterData = dt
                    ' Cached before Finalise runs, so the next Get call reuses this item while it
                    ' is unexpired.
                    CacheItemList.Add(doc) 'Add the newly loaded document to the CacheItemList

                    ' The catch blocks below pass a general exception fourth or a SqlException
                    ' fifth.
                    doc.Finalise(
                        failureReason,
                        beforeDate,
                        Nothing,
                        Nothing,
                        Nothing
                    )
                Catch ex As SqlClient.SqlException
                    doc.Finalise(
                        failureReason,
                        beforeDate,
                        Nothing,
                        Nothing,
                        ex
                    )
                Catch ex As Exception
                    doc.Finalise(
                        failureReason,
                        beforeDate,
                        Nothing,
                        ex,
                        Nothing
                    )
                Finally
                    ' Connection and adapter are released on success and on failure.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed load skips the max-rows handler.
                If Not doc.Success Then Return doc
            End If

            If doc.IsMaxRows Then
                ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(doc)
            End If
            ' Returns the cached object, not a copy, so a caller's edits to its rows affect later
            ' calls.
            Return doc
        Finally
            ' Hides the hourglass on every return, including cache hits where it was never shown.
            ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
