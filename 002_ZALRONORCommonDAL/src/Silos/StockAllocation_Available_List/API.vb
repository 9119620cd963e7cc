' Serves rows from usp_GetStockAllocation_Available_List through an in-memory cache held by each
' API instance, keyed by search text, client, job, product and product type. Get sweeps expired
' items out of the shared BlockingCollection and then looks for a cached item able to answer the
' request. A complete cached result fetched with a broader client, job or product filter can serve
' a narrower request. On a miss it runs the procedure, trims oversize results and caches them.
' Every successful result passes through CacheItem.ApplyLinq, which narrows the rows to the
' requested client, job and product in a new item.
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports System.Drawing.Printing

Namespace Silos.StockAllocation_Available_List

    Public Class API

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockAllocation_Available_List"

        ''' <summary>
        ''' Indexer usable as api(id); it is true only when exactly one cached item carries that
        ''' CacheItemID.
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
        ''' All five arguments are optional. Nothing for ClientID, JobID or ProductID leaves that
        ''' column unfiltered in ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional ByVal [DBSearchText] As String = Nothing, Optional ByVal [ClientID] As Integer? = Nothing, Optional ByVal [JobID] As Integer? = Nothing, Optional ByVal [ProductID] As Integer? = Nothing, Optional ByVal [ProductTypeID] As Integer? = Nothing) As CacheItem

            Dim tmpCacheItem As New CacheItem([DBSearchText], [ClientID], [JobID], [ProductID], [ProductTypeID])
            Dim strErrCode As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Expiry sweep: the bound is read once and the default BlockingCollection store is
                ' first-in first-out. Each item present at the start is therefore taken once and
                ' put back only while its ExpiryDateTime lies ahead.
                For n = 1 To CacheItemList.Count
                    Dim ExpiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(ExpiredItem) AndAlso ExpiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(ExpiredItem)
                Next

                ' Items that expire last are tried first, and the first match wins.
                For Each CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated result lacks the rows beyond MaxRows, so it is reused only when
                    ' all five keys match exactly. Narrowing it further could miss matching rows
                    ' that were cut off.
                    If CacheItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(CacheItem.[DBSearchText], [DBSearchText]) AndAlso GeneralHelpers.ExactMatch(CacheItem.[ClientID], [ClientID]) AndAlso GeneralHelpers.ExactMatch(CacheItem.[JobID], [JobID]) AndAlso GeneralHelpers.ExactMatch(CacheItem.[ProductID], [ProductID]) AndAlso GeneralHelpers.ExactMatch(CacheItem.[ProductTypeID], [ProductTypeID]) Then
                            tmpCacheItem = CacheItem
                            Exit For
                        End If
                    Else
                        ' A complete result can answer a narrower request. A cached Nothing for
                        ' ClientID, JobID or ProductID accepts any requested value, while the
                        ' search text must be equal and ProductTypeID must match exactly. Example:
                        ' take a cached item with ClientID Nothing and JobID 7, and the other keys
                        ' equal. It matches a request for ClientID 12 and JobID 7, and ApplyLinq
                        ' then keeps only client 12's rows.
                        If CacheItem.[DBSearchText] = [DBSearchText] AndAlso (CacheItem.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(CacheItem.[ClientID], [ClientID])) AndAlso (CacheItem.JobID Is Nothing OrElse GeneralHelpers.ExactMatch(CacheItem.[JobID], [JobID])) AndAlso (CacheItem.ProductID Is Nothing OrElse GeneralHelpers.ExactMatch(CacheItem.[ProductID], [ProductID])) AndAlso GeneralHelpers.ExactMatch(CacheItem.[ProductTypeID], [ProductTypeID]) Then
                            tmpCacheItem = CacheItem
                            Exit For
                        End If
                    End If
                Next

                ' Still Nothing only when no cached item qualified.
                If tmpCacheItem.MasterData Is Nothing Then

                    ' The tick count becomes the CacheItemID that CacheExists looks up. Timeout,
                    ' expiry and row limit come from RENNONOR.DataLayer for this procedure.
                    tmpCacheItem.CacheItemID = DateTime.Now.Ticks
                    tmpCacheItem.ProcName = "usp_GetStockAllocation_Available_List"
                    tmpCacheItem.RootName = "StockAllocation_Available_List"
                    tmpCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    tmpCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockAllocation_Available_List)
                    tmpCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockAllocation_Available_List)
                    tmpCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockAllocation_Available_List)

                    Dim connection As DAL.Framework.Connection = New DAL.Framework.Connection
                    Dim sqlCmd As SqlCommand
                    Dim DA As New SqlDataAdapter
                    Dim DT As New DataTable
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

                        ' Example: MaxRows 1000 with 1200 rows fetched sets IsMaxRows and keeps
                        ' the first 1000. From then on, the item can serve only exact-key
                        ' requests.
                        If intDtRows > tmpCacheItem.MaxRows Then
                            tmpCacheItem.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(tmpCacheItem.MaxRows).CopyToDataTable
                        End If

                        tmpCacheItem.MasterData = DT
                        ' The item is cached before Finalise runs. Any exception in Fill or the
                        ' truncation skips this line, so failures are not cached.
                        CacheItemList.Add(tmpCacheItem)
                        tmpCacheItem.Finalise(strErrCode, StartTime, Nothing, Nothing, Nothing)

                    Catch sqlExp As SqlException
                        tmpCacheItem.Finalise(strErrCode, StartTime, Nothing, Nothing, sqlExp)
                    Catch exp As Exception
                        tmpCacheItem.Finalise(strErrCode, StartTime, Nothing, exp, Nothing)
                    Finally
                        ' Closes and disposes the connection and adapter on every path.
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        DA.Dispose()
                    End Try

                    ' Failures return the unfiltered item without ApplyLinq or the IsMaxRows
                    ' callback.
                    If Not tmpCacheItem.Success Then
                        Return tmpCacheItem
                    End If

                End If

                ' Truncated results are reported to HandleDALIsMaxRows using the cached item, not
                ' the filtered copy. Both branches then return a copy made by ApplyLinq, whose
                ' rows sit in a new table rather than the cached one.
                If tmpCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(tmpCacheItem)
                    Return tmpCacheItem.ApplyLinq([ClientID], [JobID], [ProductID])
                Else
                    Return tmpCacheItem.ApplyLinq([ClientID], [JobID], [ProductID])
                End If

            Finally
                ' Hides the hourglass on every exit, cache hits included.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class


End Namespace
