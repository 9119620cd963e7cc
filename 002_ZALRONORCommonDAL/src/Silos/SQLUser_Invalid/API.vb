' Returns the rows of usp_Permissions_GetSQLUser_Invalid, holding them in CacheItemList until they
' expire. On each Get, expired items are pulled out of the collection, and the one with the latest
' ExpiryDateTime is reused if any remains. Otherwise the procedure runs with the stored
' credentials, and the trimmed table is cached. Errors never escape Get: they are handed to
' Finalise, and the item is returned, with Success checked before the max-rows callback.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.SQLUser_Invalid

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SQLUser_Invalid"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts all matches rather than stopping at the first, so a duplicated id reads
                ' as absent.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem
            Dim currentItem As New CacheItem

            currentItem.ProcName = "usp_Permissions_GetSQLUser_Invalid"
            currentItem.RootName = "SQLUser_Invalid"
            currentItem.RootDisplayName = "SQLUser_Invalid"

            Dim errorCode As String = Nothing
            ' Stamped on every call, whether the cache is hit or missed.
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Expire Cache
                For n = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    ' TryTake removes one item per turn: a live item goes back in, and an expired
                    ' one is dropped. Example: of two items, one expiring in five minutes and one
                    ' that expired five minutes ago, only the first remains.
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    currentItem = cachedItem
                    Exit For
                Next

                'retreive from SQL if not from Cache and add to Cache
                If currentItem.MasterData Is Nothing Then
                    ' Key 21027 selects this silo's timeout, expiry minutes and row cap.
                    currentItem.CacheItemID = System.DateTime.Now.Ticks
                    currentItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21027)
                    currentItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(21027)
                    currentItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(21027)

                    Dim dbConn As New Framework.Connection
                    Dim dbCmd As SqlCommand
                    Dim dbAdapter As New SqlDataAdapter
                    Dim dbTable As New DataTable
                    Dim dbExecutionStart As Long = DateTime.Now.Ticks
                    currentItem.Parameters = currentItem.SQLParameters
                    Try
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dbConn.ConnectionError)

                        dbCmd = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = currentItem.QueryTimeout, .CommandText = currentItem.ProcName}
                        dbCmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)
                        dbAdapter.SelectCommand = dbCmd

                        dbTable.BeginLoadData()
                        dbAdapter.Fill(dbTable)
                        dbTable.EndLoadData()

                        Dim totalRowCount As Integer = dbTable.Rows.Count
                        ' Example: with MaxRows 50, a result of 51 rows keeps 50 and sets
                        ' IsMaxRows, while exactly 50 rows leaves the table whole.
                        If totalRowCount > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            dbTable = dbTable.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable
                        End If

                        currentItem.MasterData = dbTable
                        CacheItemList.Add(currentItem)

                        currentItem.Finalise(errorCode, dbExecutionStart, Nothing, Nothing, Nothing)
                    Catch exSql As SqlException
                        currentItem.Finalise(errorCode, dbExecutionStart, Nothing, Nothing, exSql)
                    Catch ex As Exception
                        currentItem.Finalise(errorCode, dbExecutionStart, Nothing, ex, Nothing)
                    Finally
                        ' Runs on success and failure alike, closing and disposing the connection
                        ' and adapter before the Success check below.
                        If dbConn IsNot Nothing Then dbConn.CloseConn()
                        dbConn.Dispose()
                        dbAdapter.Dispose()
                    End Try

                    ' A failed fetch returns here and skips the max-rows callback, but the outer
                    ' Finally still hides the hourglass.
                    If currentItem.Success = False Then
                        Return currentItem
                    End If
                End If

                If currentItem.IsMaxRows Then ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

                Return currentItem
            Finally
                ' Hide runs on every call, while Show runs only on a cache miss.
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
