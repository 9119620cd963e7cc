Imports ZALRONOR.Common.Exceptions
Imports ZALRONOR.Common.ExtensionMethods
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Extensions
Imports ZALRONOR.Common.Enumerations
Imports ZALRONOR.Common.Helpers
Imports System.IO
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.StockAllocation
  ''' <summary>
  ''' Serves stock allocation lookups from usp_GetStockAllocation, keeping fetched tables in an
  ''' in-memory cache and narrowing them to each request's criteria.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared by every Get on this instance; items leave it when their ExpiryDateTime has passed.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "StockAllocation"

    ''' <summary>
    ''' Indexer to check existance of cached item
    ''' </summary>
    ''' <remarks>Does not reset the cache expiration ie does not count as cache activity for expiry purposes</remarks>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' Need this to be a precise count and do not want to apply the same expiration and criteria as for Get below ie no need to check for cache expiration etc and do want to count 
        ' any and all entries hence not calling Get from here
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Inbuilt caching. Checks for the appropriate cached item before going to the database
    ''' </summary>
    ''' <param name="DBSearchText"></param>
    ''' <param name="ClientID"></param>
    ''' <param name="JobID"></param>
    ''' <param name="ProductID"></param>
    ''' <param name="ProductTypeID"></param>
    ''' <param name="PurchaseOrderID"></param>
    ''' <returns></returns>
    Public Function [Get](Optional DBSearchText As String = Nothing, Optional ClientID As Integer? = Nothing, Optional JobID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing, Optional PurchaseOrderID As Integer? = Nothing) As CacheItem

      Dim ci As New CacheItem(DBSearchText, ClientID, JobID, ProductID, ProductTypeID, PurchaseOrderID)

      Dim message As String = Nothing
      ' Every Get counts as activity, cache hit or not, unlike the CacheExists indexer.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        Dim r As CacheItem

        ' cache housekeeping first. Then get the cache...
        For n = 1 To CacheItemList.Count
          If CacheItemList.TryTake(r) AndAlso r.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(r)
        Next

        ' Now, get correct cache, checking latest first
        ' The first cache match will be the most suitable as it is bigger - obviously - than any subsequent ones, leaving as many smaller ones as we like
        For Each cache As CacheItem In CacheItemList.OrderByDescending(Function(u) u.ExpiryDateTime)
          If cache.IsMaxRows Then
            ' visibility of sub-sets of *maximised* caches is not allowed because the limited row set in the cache may not include the wanted row. Nor can we go back to the DB for a sub-set search
            ' If cache was maximised then check the search attributes are bang on, (except MaxRows should not be maximised of course but that is catered fot in the actual search procedure),... 
            If cache.DBSearchText.ExactMatch(DBSearchText) AndAlso
               cache.ClientID.ExactMatch(ClientID) AndAlso
               cache.JobID.ExactMatch(JobID) AndAlso
               cache.ProductID.ExactMatch(ProductID) AndAlso
               cache.ProductTypeID.ExactMatch(ProductTypeID) AndAlso
               cache.PurchaseOrderID.ExactMatch(PurchaseOrderID) Then
              ' If Maximised and all other search arguments are exact matches...
              ci = cache
              Exit For
            End If
          Else
            ' If not a max-row cache then allow for sub-sets (ie if all other search and select criteria are as above)
            If cache.DBSearchText = DBSearchText AndAlso
               Not (cache.ClientID.HasValue AndAlso Not cache.ClientID.ExactMatch(ClientID)) AndAlso
               Not (cache.JobID.HasValue AndAlso Not cache.JobID.ExactMatch(JobID)) AndAlso
               Not (cache.ProductID.HasValue AndAlso Not cache.ProductID.ExactMatch(ProductID)) AndAlso
               Not (cache.ProductTypeID.HasValue AndAlso Not cache.ProductTypeID.ExactMatch(ProductTypeID)) AndAlso
               Not (cache.PurchaseOrderID.HasValue AndAlso Not cache.PurchaseOrderID.ExactMatch(PurchaseOrderID)) Then
              ci = cache
              Exit For
            End If
          End If
        Next

        ' MasterData is only empty when no cache matched and ci is still the new item built from
        ' the request.
        If ci.MasterData Is Nothing Then

          ' Set up this cache item's properties
          ci.CacheItemID = Now.Ticks
          ci.ProcName = "usp_GetStockAllocation"
          ci.RootName = "StockAllocation"
          ci.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockAllocation)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockAllocation)
          ' All three settings are read with the same key, so they stay in step for this lookup.
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockAllocation)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable

          Dim startTime = DateTime.Now.Ticks
          ci.Parameters = ci.SQLParameters
          Try
            ' Hidden in the outer Finally, which runs on every path including cache hits and early
            ' returns.
            RENNONOR.ShowDALHourGlass?.Invoke()
            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = ci.QueryTimeout,
              .CommandText = ci.ProcName
            }
            ' The getter builds new SqlParameter objects on each read, so the command never shares
            ' the instances stored in ci.Parameters; a SqlParameter can belong to only one
            ' parameter collection.
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
            da.SelectCommand = cmd
            ' Suspends notifications, index upkeep and constraint checks while Fill loads, then
            ' applies them once.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' MaxRows?
            ' Throw away the overflow data returned
            Dim rowCount = dt.Rows.Count
            ' Only more rows than MaxRows marks the cache; e.g. with MaxRows 500, 620 rows keep
            ' the first 500 and set IsMaxRows, while exactly 500 rows do not.
            If rowCount > ci.MaxRows Then
              ' Indicate this cache item is limited to maxrows
              ci.IsMaxRows = True
              ' CopyToDataTable throws on an empty sequence, so a MaxRows of zero or less with
              ' rows returned ends in the general Catch below.
              dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
            End If

            ci.MasterData = dt

            ' Added only after a successful fill, so failed queries are never cached.
            CacheItemList.Add(ci)

            ci.Finalise(message, startTime, Nothing, Nothing, Nothing)

          Catch ex As SqlClient.SqlException
            ' SQL errors and other errors go to separate Finalise arguments so they can be told
            ' apart.
            ci.Finalise(message, startTime, Nothing, Nothing, ex)
          Catch ex As Exception
            ci.Finalise(message, startTime, Nothing, ex, Nothing)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          If Not ci.Success Then
            ' A failed item goes back unfiltered and without the max-rows warning.
            Return ci
          End If

        End If
        ' In all cases throw away excessive data not meeting search criteria
        ' This saves down-stream code having to scan for data in potentially huge tables
        If ci.IsMaxRows Then
          ' In case someone tries anything clever give them the least of two evils, a maxrows warning!
          RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
        End If
        ' Returns a new item, so the cached MasterData stays intact for later callers.
        Return ci.ApplyLinq(ClientID, JobID, ProductID, ProductTypeID, PurchaseOrderID)

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' A set of search criteria together with the cached result it produced.
  ''' </summary>
  Public Class CacheItem
    Inherits Global.ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property DBSearchText As String
    Public Property ClientID As Integer?
    Public Property JobID As Integer?
    Public Property ProductID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property PurchaseOrderID As Integer?

    ''' <summary>
    ''' Names and order are the parameters sent to the stored procedure.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        params.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        params.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
        params.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
        Return params
      End Get
    End Property

    ''' <summary>
    ''' For Screen Grid Dynamic filtering
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Sub New()

    End Sub

    Sub New(DBSearchText As String, ClientID As Integer?, JobID As Integer?, ProductID As Integer?, ProductTypeID As Integer?, PurchaseOrderID As Integer?)
      Me.DBSearchText = DBSearchText
      Me.ClientID = ClientID
      Me.JobID = JobID
      Me.ProductID = ProductID
      Me.ProductTypeID = ProductTypeID
      Me.PurchaseOrderID = PurchaseOrderID
    End Sub

    ''' <summary>
    ''' Returns a new item carrying the requested criteria and the cache's identity and expiry, with
    ''' rows narrowed to those criteria.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?, JobID As Integer?, ProductID As Integer?, ProductTypeID As Integer?, PurchaseOrderID As Integer?) As CacheItem
      Dim ci As New CacheItem(DBSearchText, Me.ClientID, Me.JobID, Me.ProductID, Me.ProductTypeID, Me.PurchaseOrderID)
      ci.ClientID = ClientID
      ci.JobID = JobID
      ci.ProductID = ProductID
      ci.ProductTypeID = ProductTypeID
      ci.PurchaseOrderID = PurchaseOrderID
      ci.CacheItemID = CacheItemID
      ci.CacheExpiryMins = CacheExpiryMins
      ci.ExpiryDateTime = ExpiryDateTime
      ci.ProcName = ProcName
      ci.RootName = RootName

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim drs As IEnumerable(Of DataRow)
        Try
          ' A criterion left empty filters nothing. When a criterion is set, rows whose column is
          ' DBNull are excluded, because the Nothing comparison converts to False.
          drs = MasterData.AsEnumerable.Where(Function(row) (Not ci.ClientID.HasValue OrElse (ci.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = ci.ClientID)) AndAlso
                                                           (Not ci.JobID.HasValue OrElse (ci.JobID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBID) = ci.JobID)) AndAlso
                                                           (Not ci.ProductID.HasValue OrElse (ci.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = ci.ProductID)) AndAlso
                                                           (Not ci.ProductTypeID.HasValue OrElse (ci.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = ci.ProductTypeID)) AndAlso
                                                           (Not ci.PurchaseOrderID.HasValue OrElse (ci.PurchaseOrderID.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERID) = ci.PurchaseOrderID))).Select(Function(row) row)
        Catch firstExceptionx As Exception
          Throw New Exception("Linq filtering exception for StockAllocation", firstExceptionx)
        End Try
        If drs IsNot Nothing AndAlso drs.Count > 0 Then
          ' CopyToDataTable throws on an empty sequence, so no matches give an empty Clone that
          ' keeps the schema.
          ci.MasterData = drs.CopyToDataTable
        Else
          ci.MasterData = MasterData.Clone
        End If
      Else
        ' Copy brings schema and rows, keeping the cached table separate.
        ci.MasterData = MasterData.Copy
      End If

      Return ci

    End Function

  End Class

End Namespace
