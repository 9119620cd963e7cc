' Runs the usp_GetMovement_CurrentStockReq stored procedure and keeps each result in an in-memory
' cache, so that later requests with compatible filters are answered from memory. Get first drops
' expired entries, then looks for a cached entry whose key covers the request. On a miss it builds
' a CacheItem, fills it from the database and adds it to CacheItemList. Either way, the caller
' gets a filtered copy from CacheItem.ApplyLinq, never the cached entry itself. The hourglass
' delegates on RENNONOR wrap the database call, and HideDALHourGlass runs on every exit.
Namespace Silos.Movement_CurrentStockReq
Public Class API

   Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

   ''' <summary>
   ''' Shared by every call to Get. BlockingCollection allows concurrent TryTake/Add, which the
   ''' expiry sweep depends on. Entries are only added after MasterData has been filled.
   ''' </summary>
   Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
   Friend Property CacheName As String = "Movement_CurrentStockReq"

   Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
         ' Counts entries carrying this ID. The result is True only when exactly one exists, so
         ' duplicate IDs read as False.
         Dim countCacheItem = Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count
         Return (countCacheItem = 1)
      End Get

   End Property

#Region " Constructor Methods "

   ''' <summary>
   ''' These credentials are used for each database connection that Get opens on a cache miss.
   ''' </summary>
   Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)

      _appDbCredentials = appDbCredentials
   End Sub


#End Region

   Public Function [Get](
                        Optional ClientID As System.Nullable(Of Integer) = Nothing, _
         Optional IsConsumable As Boolean = False, _
         Optional IsPurchaseReq As Boolean = False, _
         Optional JobID As System.Nullable(Of Integer) = Nothing, _
         Optional ProductID As System.Nullable(Of Integer) = Nothing, _
         Optional ProductTypeID As System.Nullable(Of Integer) = Nothing, _
         Optional SupplierID As System.Nullable(Of Integer) = Nothing) _
         As CacheItem

      ' Starts as the request key with no MasterData. It is replaced only if a cached entry
      ' matches, so MasterData Is Nothing later means a cache miss.
      Dim cacheItemRequest As CacheItem = New CacheItem(ClientID, IsConsumable, IsPurchaseReq, JobID, ProductID, ProductTypeID, SupplierID)
      Dim errorDetail As String = Nothing
      ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
      Try

         ' clear out expired cache items
         Dim oldCacheItem As CacheItem = Nothing
         ' discard any expired cache items
         For n = 1 To CacheItemList.Count
            ' Takes each entry once, using the count read when the loop starts, and puts back only
            ' those whose ExpiryDateTime is still in the future. Expired ones are simply not
            ' re-added.
            If CacheItemList.TryTake(oldCacheItem) AndAlso oldCacheItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(oldCacheItem)
         Next

         ' determine if cache item already exists
         For Each item In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
            ' 1st check if this is a max rows instance.
            ' If so, all the (non-null) cache parameters must match exactly - take the max rows instance
            If item.IsMaxRows Then
               ' A truncated (max-rows) entry holds only part of its result, so it may serve only
               ' a request whose seven values all pass ExactMatch. Otherwise it is skipped here
               ' and never tested by the looser rules below.
               If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso _
               ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.IsConsumable, IsConsumable) AndAlso _
               ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.IsPurchaseReq, IsPurchaseReq) AndAlso _
               ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso _
               ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso _
               ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso _
               ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) _
            Then
                  cacheItemRequest = item
                  Exit For
               Else
                  Continue For
               End If
            End If

            ' Limit Client scope
            If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
               Continue For
            End If

            ' Boolean clause 1: IsConsumable must match
            If Not item.IsConsumable = IsConsumable Then
               Continue For
            End If

            ' Boolean clause 2: IsPurchaseReq must match
            If Not item.IsPurchaseReq = IsPurchaseReq Then
               Continue For
            End If

            ' Limit Job scope
            If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.JobID, JobID) Then
               Continue For
            End If

            ' ProductID, ProductTypeID and SupplierID are checked only when the cached entry has a
            ' value. An entry fetched with ProductID Nothing covers every product, so a request
            ' for ProductID 5 can reuse it. ApplyLinq then keeps only the rows for product 5.
            If item.ProductID IsNot Nothing Then
               If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then
                  Continue For
               End If
            End If

            If item.ProductTypeID IsNot Nothing Then
               If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
                  Continue For
               End If
            End If

            If item.SupplierID IsNot Nothing Then
               If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                  Continue For
               End If
            End If

            ' Entries are scanned latest-expiry first, so the freshest qualifying entry wins.
            cacheItemRequest = item
            Exit For

         Next

         If cacheItemRequest.MasterData Is Nothing Then

            ' Ticks gives the new entry an ID; CacheExists looks entries up by this value.
            cacheItemRequest.CacheItemID = DateTime.Now.Ticks
            cacheItemRequest.ProcName = "usp_GetMovement_CurrentStockReq"
            cacheItemRequest.RootName = "Movement_CurrentStockReq"
            cacheItemRequest.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
            cacheItemRequest.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_CurrentStockReq)
            cacheItemRequest.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_CurrentStockReq)
            cacheItemRequest.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_CurrentStockReq)


            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim da As New SqlClient.SqlDataAdapter
            Dim dt As New DataTable()
            Dim ticks1 As Long = DateTime.Now.Ticks

            cacheItemRequest.Parameters = cacheItemRequest.SQLParameters

            Try ' get the data

               ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
               conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
               cmd = New SqlClient.SqlCommand() With {
                  .Connection = conn.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = cacheItemRequest.QueryTimeout,
                  .CommandText = cacheItemRequest.ProcName
               }
               cmd.Parameters.AddRange(cacheItemRequest.SQLParameters.ToArray)

               da.SelectCommand = cmd
               dt.BeginLoadData()
               da.Fill(dt)
               dt.EndLoadData()

               Dim returnRowCount As Integer = dt.Rows.Count

               ' Example: with 1200 rows returned and MaxRows 1000, the entry is flagged IsMaxRows
               ' and keeps the first 1000 rows. If MaxRows is Nothing, the comparison yields
               ' Nothing and no truncation happens.
               If returnRowCount > cacheItemRequest.MaxRows Then
                  cacheItemRequest.IsMaxRows = True
                  dt = (From row In dt).Take(cacheItemRequest.MaxRows.Value).CopyToDataTable
               End If

               cacheItemRequest.MasterData = dt
               ' Added to the cache before Finalise is called. The same object is what later
               ' requests will find and reuse.
               CacheItemList.Add(cacheItemRequest)

               cacheItemRequest.Finalise(errorDetail, ticks1, Nothing, Nothing, Nothing)

            Catch sqlEx As SqlClient.SqlException
               cacheItemRequest.Finalise(errorDetail, ticks1, Nothing, Nothing, sqlEx)
            Catch ex As Exception
               cacheItemRequest.Finalise(errorDetail, ticks1, Nothing, ex, Nothing)
            Finally
               ' Runs on success and on failure, so the connection and adapter are released either
               ' way.
               If conn IsNot Nothing Then conn.CloseConn()
               conn.Dispose()
               da.Dispose()
            End Try

            ' On failure, the request item is returned as is, carrying its failure state, and no
            ' filtering is applied.
            If Not cacheItemRequest.Success Then Return cacheItemRequest


         End If

         ' Fires for both fresh and cached truncated results, so the handler learns that the data
         ' is incomplete every time.
         If cacheItemRequest.IsMaxRows Then
            ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemRequest)
         End If

         ' Returns a copy with its own DataTable, so callers cannot change the rows held in the
         ' cache.
         Return cacheItemRequest.ApplyLinq(ProductID, ProductTypeID, SupplierID)
      Finally
         ' The outer Finally also runs on cache hits, where ShowDALHourGlass was never invoked.
         ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

   End Function


End Class

Public Class CacheExpiry

End Class
End Namespace
