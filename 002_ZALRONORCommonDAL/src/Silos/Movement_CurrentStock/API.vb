#Region " Imports "

Imports ZALRONOR.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers

#End Region ' Imports

Namespace Silos.Movement_CurrentStock

  ''' <summary>
  ''' Caches stored-procedure results per instance. Each instance has its own list, so two instances
  ''' never share cached data.
  ''' </summary>
  Public Class API

#Region " Fields "

    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region ' Fields

#Region " Constructors "

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region ' Constructors

#Region " Properties "

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Movement_CurrentStock"

#End Region ' Properties

#Region " Index Functions "

    ''' <summary>
    ''' Returns False both when no item has this id and when more than one does.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count() = 1
      End Get
    End Property

#End Region ' Index Functions


#Region " Get "

    ''' <summary>
    ''' Returns a CacheItem whose data contains all matches for all parameters passed to it.
    ''' </summary>
    ''' <param name="DBSearchText">Search text passed to the stored procedure.</param>
    ''' <param name="CurrentStockID">Search value to match a record's CurrentStockID column value.</param>
    ''' <param name="ProductID">Search value to match a record's ProductID column value.</param>
    ''' <param name="ProductTypeID">Search value to match a record's ProductTypeID column value.</param>
    ''' <param name="StockLocationID">Search value to match a record's StockLocationID column value.</param>
    ''' <returns>New CacheItem object populated with linq querying.</returns>
    Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal CurrentStockID As Int32? = Nothing, Optional ByVal ProductID As Int32? = Nothing, Optional ByVal ProductTypeID As Int32? = Nothing, Optional ByVal StockLocationID As Int32? = Nothing) As CacheItem

      ' Starts with no data. If no cached item matches, this is the item that gets fetched and
      ' cached.
      Dim ci As New CacheItem(DBSearchText, CurrentStockID, ProductID, ProductTypeID, StockLocationID)
      Dim callingMethod As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        Dim element As CacheItem = Nothing

        For i As Integer = 1 To Me.CacheItemList.Count
          If Me.CacheItemList.TryTake(element) AndAlso element.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(element)
        Next

        ' Loop through the cache in reverse order so that the most recent set of relevant rows is returned (just in case there is more than one set returned for the same query, although this occurrence should be minimal, if it occurs at all).
        For Each item In From item1 In Me.CacheItemList Order By item1.ExpiryDateTime Descending

          ' A truncated result holds only the first MaxRows rows, so it can answer only the
          ' identical query. Narrowing it in memory could leave out rows that were cut off.
          If item.IsMaxRows Then

            If ExactMatch(item.DBSearchText, DBSearchText) AndAlso ExactMatch(item.CurrentStockID, CurrentStockID) AndAlso ExactMatch(item.ProductID, ProductID) AndAlso ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso ExactMatch(item.StockLocationID, StockLocationID) Then
              ci = item
              Exit For
            End If

          ElseIf item.DBSearchText = DBSearchText AndAlso (item.CurrentStockID Is Nothing OrElse ExactMatch(item.CurrentStockID, CurrentStockID)) AndAlso (item.ProductID Is Nothing OrElse ExactMatch(item.ProductID, ProductID)) AndAlso (item.ProductTypeID Is Nothing OrElse ExactMatch(item.ProductTypeID, ProductTypeID)) AndAlso (item.StockLocationID Is Nothing OrElse ExactMatch(item.StockLocationID, StockLocationID)) Then
            ' A complete result holds every row allowed by its non-null filters, so a narrower
            ' request is answered here by ApplyLinq without calling the database.
            ci = item
            Exit For
          End If
        Next

        ' Still Nothing only when no cached item matched.
        If ci.MasterData Is Nothing Then

          ' This Ticks value becomes the ID that CacheExists looks up.
          ci.CacheItemID = DateTime.Now.Ticks
          ci.ProcName = "usp_GetMovement_CurrentStock"
          ci.RootName = "Movement_CurrentStock"
          ci.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock)

          Dim db As New Connection
          Dim cmd As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTime As Long = DateTime.Now.Ticks

          ci.Parameters = ci.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

            cmd = New SqlClient.SqlCommand With {.Connection = db.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}

            'Pass SQLParameters to reduce compilations
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray)

            da.SelectCommand = cmd

            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Dim rowCount As Integer = dt.Rows.Count

            ' The result is flagged only when it has more rows than MaxRows. For example, with
            ' MaxRows 500, 620 returned rows keep 500 and set IsMaxRows; exactly 500 rows are not
            ' flagged.
            If rowCount > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = dt.AsEnumerable().Take(ci.MaxRows).CopyToDataTable()
            End If

            ci.MasterData = dt

            ' Added before Finalise. An exception before this line leaves nothing cached.
            Me.CacheItemList.Add(ci)

            ci.Finalise(callingMethod, startTime)

          Catch sqlEx As SqlClient.SqlException
            ci.Finalise(callingMethod, startTime, , , sqlEx)
          Catch ex As Exception
            ci.Finalise(callingMethod, startTime, , ex)
          Finally
            db?.CloseConn()
            db.Dispose()
            da.Dispose()
          End Try

          ' On failure the unfiltered item is returned with what Finalise recorded, and filtering
          ' is skipped.
          If Not ci.Success Then
            Return ci
          End If

        End If

        ' Raised whenever a truncated result is returned, including cache hits.
        If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

        ' Always returns a new item and table, so callers never hold the cached data itself.
        Return ci.ApplyLinq(CurrentStockID, ProductID, ProductTypeID, StockLocationID)

      Finally
        ' Runs on every exit. The matching Show runs only when the database is called.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region ' Get

  End Class

End Namespace
