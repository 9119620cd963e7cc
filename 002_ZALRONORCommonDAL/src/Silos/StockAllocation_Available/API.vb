' Serves rows from the usp_GetStockAllocation_Available stored procedure, keyed by RowID, through
' an in-memory cache held by each API instance. Each Get call first drops expired items from the
' shared BlockingCollection. It then looks for a cached item with the same RowID. Only when
' nothing matches does it open a connection with the credentials given at construction, run the
' procedure and store the result. Results larger than the configured row limit are cut down and
' flagged so the IsMaxRows callback can react.
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports System.Drawing.Printing

Namespace Silos.StockAllocation_Available

    Public Class API

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockAllocation_Available"

        ''' <summary>
        ''' Indexer usable as api(id); it is true only when exactly one cached item carries that
        ''' CacheItemID, so zero matches and duplicate matches both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns the cached item for RowID when one exists, otherwise a freshly loaded one. On a
        ''' cache hit the very instance held in the cache is returned, so changes a caller makes to
        ''' its MasterData are seen by later callers.
        ''' </summary>
        Public Function [Get](Optional ByVal [RowID] As Integer? = Nothing) As CacheItem

            Dim tmpCacheItem As New CacheItem([RowID])
            Dim strErrCode As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Expiry sweep: the loop bound is read once, and the default BlockingCollection
                ' store is first-in first-out. Taking from the front and adding to the back
                ' therefore visits each item present at the start once. An item is put back only
                ' if its ExpiryDateTime still lies ahead.
                For intPass As Integer = 1 To CacheItemList.Count
                    Dim ExpiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(ExpiredItem) AndAlso ExpiredItem.ExpiryDateTime > Date.Now Then
                        CacheItemList.Add(ExpiredItem)
                    End If
                Next

                ' Items that expire last are tried first, so when several share a RowID that one
                ' wins. Truncated and complete items are matched the same way here, on RowID
                ' alone.
                For Each CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If CacheItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(CacheItem.[RowID], [RowID]) Then
                            tmpCacheItem = CacheItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(CacheItem.[RowID], [RowID]) Then
                            tmpCacheItem = CacheItem
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when no cached item matched, which is the
                ' signal to query the database.
                If tmpCacheItem.MasterData Is Nothing Then

                    ' The tick count doubles as the cache key that CacheExists looks up.
                    tmpCacheItem.CacheItemID = DateTime.Now.Ticks
                    tmpCacheItem.ProcName = "usp_GetStockAllocation_Available"
                    tmpCacheItem.RootName = "StockAllocation_Available"
                    ' Timeout, expiry minutes and row limit are looked up per procedure from
                    ' RENNONOR.DataLayer.
                    tmpCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    tmpCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockAllocation_Available)
                    tmpCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockAllocation_Available)
                    tmpCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockAllocation_Available)

                    Dim connection As DAL.Framework.Connection = New DAL.Framework.Connection
                    Dim sqlCmd As SqlCommand
                    Dim DA As New SqlDataAdapter
                    Dim DT As New DataTable
                    ' Start ticks are handed to Finalise together with the outcome.
                    Dim StartTime As Long = DateTime.Now.Ticks

                    tmpCacheItem.Parameters = tmpCacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()
                        connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        sqlCmd = New SqlClient.SqlCommand()
                        sqlCmd.Connection = connection.Conn
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandTimeout = tmpCacheItem.QueryTimeout
                        sqlCmd.CommandText = tmpCacheItem.ProcName

                        sqlCmd.Parameters.AddRange(tmpCacheItem.SQLParameters.ToArray())
                        DA.SelectCommand = sqlCmd

                        DT.BeginLoadData()
                        DA.Fill(DT)
                        DT.EndLoadData()
                        Dim intDtRows As Integer = DT.Rows.Count

                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept in a new table.
                        If intDtRows > tmpCacheItem.MaxRows Then
                            tmpCacheItem.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(tmpCacheItem.MaxRows).CopyToDataTable
                        End If

                        tmpCacheItem.MasterData = DT
                        ' The item joins the cache before Finalise runs. If Fill or the truncation
                        ' throws, this line is skipped and the failed item is never cached.
                        CacheItemList.Add(tmpCacheItem)
                        tmpCacheItem.Finalise(strErrCode, StartTime, Nothing, Nothing, Nothing)

                    Catch sqlExp As SqlException
                        ' SQL errors and other errors go into different Finalise arguments.
                        tmpCacheItem.Finalise(strErrCode, StartTime, Nothing, Nothing, sqlExp)
                    Catch exp As Exception
                        tmpCacheItem.Finalise(strErrCode, StartTime, Nothing, exp, Nothing)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released before Get continues.
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        DA.Dispose()
                    End Try

                    ' A failed load is returned at once and skips the IsMaxRows callback.
                    If Not tmpCacheItem.Success Then
                        Return tmpCacheItem
                    End If

                End If

                ' Both branches return the same item. The only difference is that truncated
                ' results are first passed to HandleDALIsMaxRows, whether they came from the cache
                ' or a fresh load.
                If tmpCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(tmpCacheItem)
                    Return tmpCacheItem
                Else
                    Return tmpCacheItem
                End If

            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class


End Namespace
