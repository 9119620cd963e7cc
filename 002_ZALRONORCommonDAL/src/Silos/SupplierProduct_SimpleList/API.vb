' Returns the supplier product simple list for optional filters, serving cached data when it can
' and calling the stored procedure otherwise. Get first drops expired entries, then scans the
' remaining ones in order of latest expiry and takes the first match on IsActive, ProductTypeID
' and SupplierID. On a miss it fills a DataTable, cuts it to MaxRows, adds it to the cache and
' finalises it. Every successful call returns a new item from ApplyLinq, which filters rows by the
' requested IsActive, so callers never receive the cached instance itself.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers.ParameterHelper
Imports ZALRONOR.Common.DAL.Helpers.Extensions
Imports ZALRONOR.Common.DAL.Silos

Namespace Silos.SupplierProduct_SimpleList
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SupplierProduct_SimpleList"
  ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one entry has this ID, so no match and duplicate IDs both give
      ' False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    Me._appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional ByVal IsActive As Boolean = False, Optional ByVal ProductTypeID? As Integer = Nothing, Optional ByVal SupplierID? As Integer = Nothing) As CacheItem
    Dim requestedItem As CacheItem = New CacheItem(IsActive, ProductTypeID, SupplierID)
    Dim xml As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' The loop runs once per item counted at the start: each item is taken and put back only if
      ' it expires after now. For example, with three items and one expired, there are three takes
      ' and two re-adds. An item expiring exactly now is dropped.
      For n = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso DateTime.Compare(expiredItem.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(expiredItem)
      Next
      ' Sorting by latest expiry first means that when several entries match, the one expiring
      ' last is used.
      For Each cachedItem In CacheItemList.OrderByDescending(Function(CacheItem) CacheItem.ExpiryDateTime)
        If cachedItem.IsMaxRows Then
          ' A truncated entry holds only some of the rows, so it is reused only when all three
          ' filters match exactly.
          If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) AndAlso
             Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ProductTypeID, ProductTypeID) AndAlso
             Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID) Then
            requestedItem = cachedItem
            Exit For
          End If
        Else

          ' An entry is skipped only when it was cached with IsActive True and the request is for
          ' False. An entry cached with False serves both requests, because ApplyLinq filters to
          ' active rows afterwards.
          If cachedItem.IsActive AndAlso Not cachedItem.IsActive = IsActive Then
            Continue For
          End If
          If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ProductTypeID, ProductTypeID) Then
            Continue For
          End If
          If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID) Then
            Continue For
          End If
          requestedItem = cachedItem
          Exit For
        End If
      Next

      ' Cached entries get MasterData before they are added, so Nothing here means no cached entry
      ' matched.
      If requestedItem.MasterData Is Nothing Then
        ' The current tick count becomes the cache ID for this new entry.
        requestedItem.CacheItemID = DateTime.Now.Ticks
        requestedItem.ProcName = "usp_GetSupplierProduct_SimpleList"
        requestedItem.RootName = "SupplierProduct_SimpleList"
        requestedItem.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
        requestedItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierProduct_SimpleList)
        requestedItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierProduct_SimpleList)
        requestedItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierProduct_SimpleList)


        Dim connection As New Connection
        Dim command As SqlCommand
        Dim dataAdapter As New SqlDataAdapter
        Dim data As New DataTable
        Dim start = DateTime.Now.Ticks
        requestedItem.Parameters = requestedItem.SQLParameters
        Try
          Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

          connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password)
          command = New SqlCommand With {
                .Connection = connection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = requestedItem.QueryTimeout,
                .CommandText = requestedItem.ProcName
                }
          command.Parameters.AddRange(requestedItem.SQLParameters.ToArray)
          dataAdapter.SelectCommand = command
          data.BeginLoadData()
          dataAdapter.Fill(data)
          data.EndLoadData()


          Dim currentCount As Int32 = data.Rows.Count
          ' Only a count above MaxRows counts as too many rows. For example, with MaxRows 500, 620
          ' rows are cut to the first 500 and IsMaxRows is set, while exactly 500 rows are kept
          ' whole.
          Dim isMaxRows = currentCount > requestedItem.MaxRows

          If isMaxRows Then
            requestedItem.IsMaxRows = True
            data = data.AsEnumerable.Take(requestedItem.MaxRows.Value).CopyToDataTable
          End If

          requestedItem.MasterData = data
          ' The entry is added to the cache only after Fill succeeds, so a failed query is never
          ' cached.
          CacheItemList.Add(requestedItem)
          requestedItem.Finalise(xml, start)
        Catch ex As SqlException
          requestedItem.Finalise(xml, start, sqlException:=ex)
        Catch ex As Exception
          requestedItem.Finalise(xml, start, exception:=ex)
        Finally
          If connection IsNot Nothing Then
            connection.CloseConn()
          End If
          connection.Dispose()
          dataAdapter.Dispose()
        End Try

        If Not requestedItem.Success Then
          ' A failed query returns the raw item, whose MasterData is still Nothing, and skips
          ' ApplyLinq.
          Return requestedItem
        End If

      End If

      If requestedItem.IsMaxRows Then
        ' The handler runs for truncated data whether it was just fetched or taken from the cache.
        Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(requestedItem)
      End If

      Return requestedItem.ApplyLinq(IsActive)

    Finally
      ' Hide runs on cache hits too, although Show runs only when the database is queried.
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function
End Class
End Namespace
