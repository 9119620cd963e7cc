' Reads manufacturer master data through a stored procedure with an in-memory cache, and saves or
' deletes manufacturers. Get drops expired entries and looks for a cached entry that fits the
' requested IsActive value. If none fits, it loads the table, cuts it to the configured row limit,
' stores it and finally filters it through ApplyLinq. Save and Delete each build their parameters
' and a ProcResult, run one stored procedure and record failures on the result instead of
' throwing. In their Finally blocks they clear a shared set of dependent silo caches, including
' this class's own list. Every public method stamps LastActivityDateTime on entry, and the
' hourglass hide callback runs on every path, including cache hits.
Imports ZALRONOR.Common.DAL.Framework
Imports CommonHelpers = ZALRONOR.Common.Helpers

Namespace Silos.Manufacturer

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Entries added by Get after a successful load; Get removes expired ones, and both
        ''' CacheExpiry routines empty the list.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Manufacturer"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the ID; no match or duplicate IDs
                ' give False.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' IsActive defaults to Nothing, which for a Boolean is False. The returned item is the
        ''' cached or freshly loaded entry passed through ApplyLinq with that value, or the
        ''' unfiltered item when the load failed.
        ''' </summary>
        Public Function [Get](Optional ByVal IsActive As Boolean = Nothing) As CacheItem

            ' Its MasterData stays Nothing unless a cached entry replaces it, and that Nothing is
            ' the signal used below to go to the database.
            Dim cacheItem As New CacheItem(IsActive)
            Dim returnValue As String = Nothing

            CommonHelpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Loops once for each item present at the start. With the queue ordering a
                ' BlockingCollection uses by default, each TryTake removes the oldest item and a
                ' live one is re-added at the back. For example, three items with one expired
                ' leave two items in the same relative order. If another thread empties the list
                ' first, TryTake returns False and that pass does nothing.
                For index As Integer = 1 To Me.CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(takenItem)
                Next

                ' Newest expiry first, so the most recently cached matching entry is the one
                ' reused.
                For Each existingItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If existingItem.IsMaxRows Then
                        ' A truncated entry is reused only when its IsActive matches the request
                        ' exactly by ExactMatch.
                        If CommonHelpers.GeneralHelpers.ExactMatch(existingItem.IsActive, IsActive) Then
                            cacheItem = existingItem
                            Exit For
                        End If
                    Else
                        ' A complete entry loaded with IsActive False serves any request, while
                        ' one loaded with True serves only True. For example, a cached True entry
                        ' and a False request fall through to a new database load.
                        If Not existingItem.IsActive OrElse existingItem.IsActive = IsActive Then
                            cacheItem = existingItem
                            Exit For
                        End If
                    End If
                Next

                If cacheItem.MasterData Is Nothing Then

                    ' The current tick count becomes the ID that CacheExists looks up.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.ProcName = "usp_GetManufacturer"
                    cacheItem.RootName = "Manufacturer"
                    cacheItem.PerformanceLogThreshold = CommonHelpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheItem.QueryTimeout = CommonHelpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetManufacturer)
                    ' Expiry minutes and the row limit both come from per-procedure settings keyed
                    ' by the same DBProcData value.
                    cacheItem.CacheExpiryMins = CommonHelpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetManufacturer)
                    cacheItem.MaxRows = CommonHelpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetManufacturer)
                    Dim connection As New DAL.Framework.Connection
                    Dim sqlCommand As SqlClient.SqlCommand
                    Dim sqlAdapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim serverStartTick As Long = DateTime.Now.Ticks
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        ' Shown only when the database is hit, but hidden in the outer Finally on
                        ' every path.
                        CommonHelpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        sqlCommand = New SqlClient.SqlCommand With
                                    {
                                        .Connection = connection.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = cacheItem.QueryTimeout,
                                        .CommandText = cacheItem.ProcName
                                    }
                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCommand

                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraints while Fill loads the rows.
                        dataTable.BeginLoadData()
                        sqlAdapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        Dim rowCount As Integer = dataTable.Rows.Count

                        ' For example, with MaxRows 500 and 650 rows returned, IsMaxRows becomes
                        ' True and the first 500 rows are kept. Exactly 500 rows are not flagged.
                        ' With MaxRows 0 and any rows returned, Take yields nothing,
                        ' CopyToDataTable throws, and the general Catch records the exception.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        cacheItem.MasterData = dataTable
                        ' Cached only after a successful fill and trim; an exception before this
                        ' line leaves the list unchanged.
                        Me.CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(returnValue, serverStartTick)

                    Catch ex As SqlClient.SqlException

                        cacheItem.Finalise(returnValue, serverStartTick, Nothing, Nothing, ex)

                    Catch ex As Exception

                        cacheItem.Finalise(returnValue, serverStartTick, Nothing, ex, Nothing)

                    Finally

                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        sqlAdapter.Dispose()

                    End Try

                    ' On failure the unfiltered item is returned at once, so ApplyLinq and the
                    ' max-rows callback are skipped.
                    If Not cacheItem.Success Then Return cacheItem

                End If

                ' Runs on cache hits as well, so each Get of a truncated entry raises the
                ' callback.
                If cacheItem.IsMaxRows Then CommonHelpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                Return cacheItem.ApplyLinq(IsActive)

            Finally

                CommonHelpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' ManufacturerID is sent in both directions, and the value the procedure writes back
        ''' becomes the result's ReturnValue.
        ''' </summary>
        Public Function Save(IsActive As Boolean, ManufacturerID As Integer?, ByVal ManufacturerName As String) As ProcResult

            Dim procResult As ProcResult
            Dim sqlParameterList As New List(Of SqlClient.SqlParameter)
            Dim returnValue As String = Nothing

            CommonHelpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                sqlParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                sqlParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.InputOutput, ManufacturerID))
                sqlParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerName", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerName))

                procResult = New ProcResult With
                                {
                                    .ProcName = "usp_SaveManufacturer",
                                    .RootName = "Manufacturer",
                                    .Parameters = sqlParameterList,
                                    .ProcType = Constants.Enums.ProcType.SAVE,
                                    .PerformanceLogThreshold = CommonHelpers.RENNONOR.DataLayer.PerformanceLogThreshold
                                }
                CommonHelpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim connection As New DAL.Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim serverStartTick As Long = DateTime.Now.Ticks

                Try

                    connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    sqlCommand = New SqlClient.SqlCommand With
                                    {
                                        .Connection = connection.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = CommonHelpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveManufacturer),
                                        .CommandText = procResult.ProcName
                                    }
                    sqlCommand.Parameters.AddRange(sqlParameterList.ToArray)

                    sqlCommand.ExecuteNonQuery()

                    ' A null output is turned into an ordinary exception, which the general Catch
                    ' below records through Finalise.
                    If sqlCommand.Parameters("@ManufacturerID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ManufacturerID")
                    procResult.ReturnValue = sqlCommand.Parameters("@ManufacturerID").Value
                    procResult.Finalise(returnValue, serverStartTick)

                Catch ex As SqlClient.SqlException

                    ' SqlException goes in the fifth argument and any other exception in the
                    ' fourth; neither is rethrown.
                    procResult.Finalise(returnValue, serverStartTick, Nothing, Nothing, ex)

                Catch ex As Exception

                    procResult.Finalise(returnValue, serverStartTick, Nothing, ex, Nothing)

                Finally

                    ' In Finally, so caches are cleared even after a failed save, and the
                    ' Manufacturer list is among them, so the next Get reloads.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()

                End Try

                Return procResult

            Finally

                CommonHelpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Same flow as Save, except that the ID is input only and no return value is read.
        ''' </summary>
        Public Function Delete(ManufacturerID As Integer?) As ProcResult

            Dim procResult As ProcResult
            Dim sqlParameterList As New List(Of SqlClient.SqlParameter)
            Dim returnValue As String = Nothing

            CommonHelpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                sqlParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))

                procResult = New ProcResult With
                                {
                                .ProcName = "usp_DeleteManufacturer",
                                .RootName = "Manufacturer",
                                .Parameters = sqlParameterList,
                                .ProcType = Constants.Enums.ProcType.DELETE,
                                .PerformanceLogThreshold = CommonHelpers.RENNONOR.DataLayer.PerformanceLogThreshold}
                CommonHelpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim connection As New DAL.Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim serverStartTick As Long = DateTime.Now.Ticks

                Try

                    connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    sqlCommand = New SqlClient.SqlCommand With
                                    {
                                        .Connection = connection.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = CommonHelpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteManufacturer),
                                        .CommandText = procResult.ProcName
                                    }
                    sqlCommand.Parameters.AddRange(sqlParameterList.ToArray)

                    sqlCommand.ExecuteNonQuery()

                    procResult.Finalise(returnValue, serverStartTick)

                Catch ex As SqlClient.SqlException

                    procResult.Finalise(returnValue, serverStartTick, Nothing, Nothing, ex)

                Catch ex As Exception

                    procResult.Finalise(returnValue, serverStartTick, Nothing, ex, Nothing)

                Finally

                    ' Clears the same dependent caches as Save, whether or not the delete
                    ' succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()

                End Try
                Return procResult

            Finally

                CommonHelpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties 21 silo cache lists, this class's own included, so later reads in those silos go
        ''' back to the database.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_Editor.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.JobProduct.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.JobProductItem.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Manufacturer.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionList.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_Report.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_Search.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
        End Sub

        ''' <summary>
        ''' Clears the same 21 lists, in the same order, as ExpireSaveRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_CostSummary.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_Editor.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Job_SimpleList.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.JobProduct.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.JobProductItem.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Manufacturer.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionList.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionList_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionListItem.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_Report.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Quote_Search.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.StockAllocation_Available.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(CommonHelpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
        End Sub

    End Class

End Namespace
