Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports System.Linq
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers


Namespace Silos.PurchaseOrder

    ''' <summary>
    ''' Reads and saves purchase orders. Each instance owns its own in-memory cache of
    ''' usp_GetPurchaseOrder results.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrder"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this ID. No match and duplicate
                ' matches both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Methods"

        Public Function [Get](Optional ByVal PurchaseOrderID As Integer? = Nothing) As CacheItem
            ' Starts as an empty item for the requested ID. It is replaced by a cached match
            ' below; otherwise its unset MasterData triggers a database fetch.
            Dim CacheItem As New CacheItem(PurchaseOrderID)
            Dim correlationID As String = Nothing

            ' Track API call from calling application
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Purge expired items from cache
                Dim purgeCount As Integer = CacheItemList.Count
                For n As Integer = 1 To purgeCount
                    Dim i As CacheItem = Nothing
                    If CacheItemList.TryTake(i) AndAlso i.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(i)
                Next

                ' Best match description:
                ' Step through our sorted list with the highest expiry date first filtering on items with exact matches on the desired filters.
                '
                ' With the highest expiry date first as soon as we find an exact match we know that it will be the one with 
                ' the highest expiry date because there can only be one item with exact match filters and by definition if this is the item with 
                ' the latest expiry date, then we have found the best match and can stop looking.
                '
                ' Note that if there are items with no defined expiry date (ExpiryDateTime = MAX) they will be grabbed first
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Both branches match only on PurchaseOrderID, so the first item in expiry
                    ' order with the same ID is used.
                    If item.IsMaxRows Then
                        ' Exact match on filter and Maxrows instance
                        If GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            CacheItem = item
                            Exit For
                        End If
                    Else
                        ' Match on remaining parmeter(s), not Maxrows instance as we'd have found it first as it expires later.
                        If GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            CacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' If MasterData is unassigned we can cache the results
                If CacheItem.MasterData Is Nothing Then

                    ' Assign an id to this request so that both new data and newly sprung cache instances can be identified and logged
                    CacheItem.CacheItemID = DateTime.Now.Ticks
                    CacheItem.ProcName = "usp_GetPurchaseOrder"
                    CacheItem.RootName = "PurchaseOrder"
                    CacheItem.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    CacheItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder)
                    CacheItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder)
                    CacheItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder)

                    Dim conn As New Connection
                    Dim comm As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim result As New DataTable
                    Dim durationTicks As Long = DateTime.Now.Ticks
                    ' Parameters keeps a record of what was sent, separate from the parameter
                    ' array given to the command below.
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Setup the connection and open it
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        ' Setup the command
                        comm = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CacheItem.QueryTimeout,
                            .CommandText = CacheItem.ProcName
                            }
                        comm.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                        ' Execute the reader
                        adapter.SelectCommand = comm
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill adds rows. EndLoadData turns them back on.
                        result.BeginLoadData()
                        adapter.Fill(result)
                        result.EndLoadData()

                        ' Are we serving a TOP(n) query?  If so flag that and trim off additional rows as required
                        If result.Rows.Count > CacheItem.MaxRows Then
                            ' Rows beyond MaxRows are cut off and the item is flagged, so callers
                            ' know the set is partial. For example, with MaxRows 500, a result of
                            ' 501 rows keeps the first 500 and sets IsMaxRows to True. A result of
                            ' exactly 500 rows is not flagged.
                            CacheItem.IsMaxRows = True
                            result = result.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
                        End If
                        ' Assign results to cache
                        CacheItem.MasterData = result
                        ' Only a completed fetch is cached. On an exception the item is returned
                        ' but not added, so the next call queries the database again.
                        CacheItemList.Add(CacheItem)
                        ' Finalise receives a SqlException in the last argument and any other
                        ' exception in the argument before it.
                        CacheItem.Finalise(correlationID, durationTicks, Nothing, Nothing, Nothing)
                    Catch ex As SqlException
                        ' Do not throw error, just record it in the CacheItem and return it
                        CacheItem.Finalise(correlationID, durationTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        ' Do not throw error, just record it in the CacheItem and return it
                        CacheItem.Finalise(correlationID, durationTicks, Nothing, ex, Nothing)
                    Finally
                        ' Close connection
                        If Not conn Is Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' If Success = False then by definition Exception must be assigned
                    If Not CacheItem.Success Then Return CacheItem
                End If
                ' Also fires for cache hits, so every return of a capped set reaches the handler.
                If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

                Return CacheItem
            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' called.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Saves one purchase order and returns the key the procedure reports. The outcome,
        ''' including any error, is recorded in the ProcResult rather than thrown.
        ''' </summary>
        Public Function Save(ByVal DeliveryExcVAT As Decimal?, ByVal DeliveryLocationID As Integer?, ByVal IsAutoPopulate As Boolean, ByVal PrivateNotes As String, ByVal PublicNotes As String, ByVal PurchaseByUID As Integer?, ByVal PurchaseOrderID As Integer?, ByVal ScheduledDeliveryDateTime As DateTime?, ByVal SupplierID As Integer?) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim correlationID As String = Nothing

            ' Track API call from calling application
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                parameters.Add(ParameterHelper.CreateParameter("DeliveryExcVAT", SqlDbType.Money, ParameterDirection.Input, DeliveryExcVAT))
                parameters.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
                parameters.Add(ParameterHelper.CreateParameter("IsAutoPopulate", SqlDbType.Bit, ParameterDirection.Input, IsAutoPopulate))
                parameters.Add(ParameterHelper.CreateParameter("PrivateNotes", SqlDbType.VarChar, ParameterDirection.Input, PrivateNotes))
                parameters.Add(ParameterHelper.CreateParameter("PublicNotes", SqlDbType.VarChar, ParameterDirection.Input, PublicNotes))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseByUID", SqlDbType.Int, ParameterDirection.Input, PurchaseByUID))
                ' InputOutput: the value passed in is sent, and the procedure's value is read back
                ' after execution.
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderID))
                parameters.Add(ParameterHelper.CreateParameter("ScheduledDeliveryDateTime", SqlDbType.DateTime, ParameterDirection.Input, ScheduledDeliveryDateTime))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

                Dim result = New ZALRONOR.Common.DAL.Framework.ProcResult With {
                    .ProcName = "usp_SavePurchaseOrder",
                    .RootName = "PurchaseOrder",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim comm As SqlCommand
                Dim durationTicks As Long = DateTime.Now.Ticks
                ' Related caches are cleared in the Finally below, so they are emptied even after
                ' a failed save.
                Try
                    ' Setup the connection and open it
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    ' Setup the command
                    comm = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePurchaseOrder),
                        .CommandText = result.ProcName
                        }
                    comm.Parameters.AddRange(parameters.ToArray)
                    ' Execute the non query
                    comm.ExecuteNonQuery()
                    ' Maintain PK value in memory and handle AutoPopulated values
                    If comm.Parameters("@PurchaseOrderID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for PurchaseOrderID")
                    Else
                        result.ReturnValue = comm.Parameters("@PurchaseOrderID").Value
                    End If
                    result.Finalise(correlationID, durationTicks, Nothing, Nothing, Nothing)
                Catch ex As SqlException
                    ' Do not throw error, just record it in the ProcResult and return it
                    result.Finalise(correlationID, durationTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    ' Do not throw error, just record it in the ProcResult and return it
                    result.Finalise(correlationID, durationTicks, Nothing, ex, Nothing)
                Finally
                    ' Dirty related caches
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' Close connection
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

End Namespace
