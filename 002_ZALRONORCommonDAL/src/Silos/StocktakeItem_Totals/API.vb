' Serves stocktake item totals from an in-memory cache and calls the usp_GetStocktakeItem_Totals
' stored procedure only when no cached document can answer the request. Each Get call first purges
' expired CacheItems from CacheItemList. It then looks for a reusable item, newest expiry first.
' On a miss it fills a DataTable through Framework.Connection, caps it at MaxRows and adds it to
' the list. Every successful result then goes through CacheItem.ApplyLinq, which returns a
' filtered copy rather than the cached table.
Namespace Silos.StocktakeItem_Totals
Public Class API
    ''' <summary>
    ''' Supplies the server, database and login that Get uses for every connection it opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Default property, so api(id) works; it is True only when exactly one cached item carries
    ''' that id, and ids are load-time ticks set in Get.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim items As Integer = (From item In Me.CacheItemList Where item.CacheItemID = id).Count
            Return items = 1
        End Get
    End Property

    ''' <summary>
    ''' Shared by every Get call on this instance; items stay here until the purge at the start of a
    ''' later Get finds them expired.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeItem_Totals"

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitted Boolean flags arrive as False and omitted IDs as Nothing; ApplyLinq treats both as
    ''' "no filter on this field", while StocktakeID must match the cached item.
    ''' </summary>
    Public Function [Get](
        Optional ByVal IsNotAsPlanned As Boolean = Nothing,
        Optional ByVal IsNotEmptyLocation As Boolean = Nothing,
        Optional ByVal ProductID As Integer? = Nothing,
        Optional ByVal ProductTypeID As Integer? = Nothing,
        Optional ByVal StocktakeID As Integer? = Nothing
    ) As CacheItem
        ' Starts as an unloaded item carrying the request filters; if no cached item matches it
        ' stays unloaded, and its Nothing MasterData triggers the database load below.
        Dim doc As New CacheItem(IsNotAsPlanned, IsNotEmptyLocation, ProductID, ProductTypeID, StocktakeID)
        Dim failureReason As String = Nothing
        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            'Remove all the cache items that have expired
            For n = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            'Find the most recent (must be displaying a certain number of rows) document based on user input
            'Order by ExpiryDateTime descending because the most recent document is the one that's most likely to have been changed recently
            For Each currentDoc As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' A truncated item holds only its first MaxRows rows, so it is reused only when
                ' ExactMatch accepts all five filters; narrowing it further could drop rows that
                ' were never cached.
                If currentDoc.IsMaxRows Then
                    If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.IsNotAsPlanned, IsNotAsPlanned) _
                    AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.IsNotEmptyLocation, IsNotEmptyLocation) _
                    AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.ProductID, ProductID) _
                    AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.ProductTypeID, ProductTypeID) _
                    AndAlso ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.StocktakeID, StocktakeID) _
                    Then
                        doc = currentDoc
                        Exit For
                    End If
                Else
                    ' A complete item can serve a narrower request: a False flag or a Nothing ID
                    ' means it was loaded without that filter, so it is skipped only when it was
                    ' itself filtered on a different value; e.g. an item loaded with ProductID
                    ' Nothing and StocktakeID 12 serves a request for product 7 in stocktake 12,
                    ' and ApplyLinq narrows it.
                    If currentDoc.IsNotAsPlanned AndAlso currentDoc.IsNotAsPlanned <> IsNotAsPlanned Then Continue For
                    If currentDoc.IsNotEmptyLocation AndAlso currentDoc.IsNotEmptyLocation <> IsNotEmptyLocation Then Continue For
                    If currentDoc.ProductID.HasValue AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.ProductID, ProductID) Then Continue For
                    If currentDoc.ProductTypeID.HasValue AndAlso Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.ProductTypeID, ProductTypeID) Then Continue For
                    ' StocktakeID is always compared, because ApplyLinq never filters on it.
                    If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(currentDoc.StocktakeID, StocktakeID) Then Continue For

                    doc = currentDoc
                    Exit For
                End If
            Next

            'Load document from the database
            If doc.MasterData Is Nothing Then
                ' The load-time ticks become the id that CacheExists looks up.
                doc.CacheItemID = DateTime.Now.Ticks

                doc.ProcName = "usp_GetStocktakeItem_Totals"
                doc.RootName = "StocktakeItem_Totals"

                ' The timeout, cache lifetime and row cap are each read per procedure from the
                ' DataLayer settings.
                doc.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                doc.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeItem_Totals)
                doc.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeItem_Totals)


                ' MaxRows is nullable; when it is Nothing, rowCount > MaxRows yields Nothing and
                ' the table is not truncated.
                doc.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeItem_Totals)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                ' The start ticks are passed to Finalise, which brackets the time spent loading.
                Dim beforeDate As Long = Date.Now.Ticks

                ' SQLParameters builds new SqlParameter objects on every read, so the command
                ' below gets a set separate from this stored one; a SqlParameter can belong to
                ' only one collection.
                doc.Parameters = doc.SQLParameters
                Try
                    ' The hourglass appears only when the database is hit, but the outer Finally
                    ' hides it on every call.
                    ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlClient.SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = doc.QueryTimeout
                    cmd.CommandText = doc.ProcName
                    cmd.Parameters.AddRange(doc.SQLParameters.ToArray)


                    da.SelectCommand = cmd
                    ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                    ' constraints while Fill adds rows.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
                    ' only the first 500 rows in procedure order are kept.
                    If rowCount > doc.MaxRows Then
                        doc.IsMaxRows = True
                        dt = (From row In dt).Take(doc.MaxRows.Value).CopyToDataTable
                    End If
                    doc.MasterData = dt
                    ' The item joins the cache as soon as its table is set, before Finalise runs.
                    CacheItemList.Add(doc) 'Add the newly loaded document to the CacheItemList

                    ' Finalise's fourth argument takes a general exception and its fifth a
                    ' SqlException; the catch blocks below route each failure to its slot, and
                    ' success passes neither.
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
                    ' Connection and adapter are released whether the load succeeded or threw.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed load returns the unfiltered item directly, skipping both the max-rows
                ' handler and ApplyLinq.
                If Not doc.Success Then Return doc
            End If

            If doc.IsMaxRows Then
                ' The handler receives the cached item itself, not the filtered copy returned
                ' below.
                ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(doc)
            End If
            ' StocktakeID is not passed because it already matched; the cached MasterData stays
            ' untouched.
            Return doc.ApplyLinq(IsNotAsPlanned, IsNotEmptyLocation, ProductID, ProductTypeID)
        Finally
            ' Runs on every return path, including cache hits and failed loads.
            ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

End Namespace
