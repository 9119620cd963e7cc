' Serves the JobProduct_Required stored procedure through an in-memory cache held by each API
' instance. Get first drops expired entries, then looks for a cached item whose ProductID and
' ProductOptionID exactly match the request. Only on a miss does it open a connection with the
' credentials given at construction, fill a table, cap it at the configured row limit and add it
' to the BlockingCollection. RENNONOR callbacks show and hide a busy indicator and report results
' that hit the cap, and CacheExists checks the collection by item ID.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Silos.JobProduct_Required

#Region "     API     "

    Public Class API

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ' The CacheItemList handles serialisation of item updates via blocking collection Add and TryTake
        ' Blocking Collection (Concurrent list) should scale better than a lock and am using ProducerConsumer Pattern
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "JobProduct_Required"

        ' Constructor

        Public Sub New(appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#Region "     Get     "
        ''' <summary>
        ''' This is the default indexer, so api(id) is True only when exactly one cached item
        ''' carries that ID. IDs are the tick count at load time.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ' Get the data from our Stored Procedure - store this in our cache collection
        ' if all is well return requested data from our cache using passed parameters

        Public Function [Get](Optional ProductID As Nullable(Of Integer) = Nothing, _
                              Optional ProductOptionID As Nullable(Of Integer) = Nothing) As CacheItem

            ' Starts as the request built from the arguments. A cache hit replaces it; otherwise
            ' this object is loaded, cached and returned.
            Dim cacheItem As CacheItem = New CacheItem(ProductID, ProductOptionID)

            Dim caller As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Firstly expire all caches
                For n = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    ' The default BlockingCollection is a FIFO queue, so taking Count items and
                    ' re-adding only the unexpired ones visits each entry once. Example: three
                    ' items with one expired leave two, still in their original order.
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Using all available cache
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A hit needs ExactMatch on both IDs whether or not the cached table was
                    ' truncated. Because of the descending sort, the match that expires latest
                    ' wins.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID) AndAlso GeneralHelpers.ExactMatch(cachedItem.ProductOptionID, ProductOptionID) Then
                            cacheItem = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID) Then
                            If GeneralHelpers.ExactMatch(cachedItem.ProductOptionID, ProductOptionID) Then
                                cacheItem = cachedItem
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Loadcache if not exists on exact match
                If cacheItem.MasterData Is Nothing Then

                    ' The tick count at load time becomes the item's ID, the value that
                    ' CacheExists searches for.
                    cacheItem.CacheItemID = Date.Now.Ticks

                    cacheItem.ProcName = "usp_GetJobProduct_Required"
                    cacheItem.RootName = "JobProduct_Required"
                    cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, expiry and row cap are each looked up for this procedure from the
                    ' data layer settings.
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobProduct_Required)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobProduct_Required)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobProduct_Required)

                    Dim myConn As Connection = New Connection

                    Dim myDataAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
                    Dim myDataTable As DataTable = New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' SQLParameters builds new objects on each access, so Parameters and the
                    ' command below hold separate instances. An SqlParameter can belong to only
                    ' one collection at a time.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        myConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password)

                        Dim myCommand = New SqlClient.SqlCommand With {
                            .Connection = myConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                            }
                        myCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        myDataAdapter.SelectCommand = myCommand
                        myDataTable.BeginLoadData()
                        myDataAdapter.Fill(myDataTable)
                        myDataTable.EndLoadData()

                        ' MaxRows is nullable; with no value the comparison yields Nothing and no
                        ' cap applies. Example: MaxRows 500 and 620 returned rows set IsMaxRows
                        ' and keep the first 500 rows.
                        If myDataTable.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            myDataTable = myDataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = myDataTable

                        ' Only a fill that completes reaches the cache; any exception skips this
                        ' Add and hands the error to Finalise.
                        Me.CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(caller, startTicks, Nothing, Nothing, Nothing)

                    Catch ex As SqlClient.SqlException
                        ' SqlException and other exceptions go to different Finalise arguments.
                        cacheItem.Finalise(caller, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        cacheItem.Finalise(caller, startTicks, Nothing, ex, Nothing)
                    Finally
                        ' Runs on every outcome, so the connection and adapter are released even
                        ' when the fill fails.
                        If myConn IsNot Nothing Then
                            myConn.CloseConn()
                        End If
                        myConn.Dispose()
                        myDataAdapter.Dispose()
                    End Try

                    ' A failed load returns at once without the max-rows callback, and the outer
                    ' Finally still hides the indicator.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' Fires for cache hits as well as fresh loads, so callers are told about truncated
                ' data either way.
                If cacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally

                ' Runs on every exit, including cache hits where the indicator was never shown and
                ' early returns.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region


    End Class

#End Region

End Namespace
