' Reads and writes production list items being returned to stock, using stored procedures and an
' in-memory cache of query results. Get first drops expired cache entries and looks for a matching
' entry; only on a miss does it open a connection, run the read procedure, cap the rows and cache
' the result. Save runs the save procedure and reads back the item ID; whether it succeeds or
' fails, it then clears this cache and the caches of related data. Both methods update the shared
' last-activity time and call the optional hourglass show and hide callbacks around database work.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductionListItem_ReturnToStock
 Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Shared by Get, which prunes and appends entries, and by CacheExpiry, which clears it after any
  ''' save.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ProductionListItem_ReturnToStock"

  ''' <summary>
  ''' True only when exactly one cached entry has this ID, so zero or duplicate IDs both give False.
  ''' </summary>
  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
   Get
    Return CacheItemList.Where(Function(item As CacheItem) (item.CacheItemID = id)).Count = 1
   End Get
  End Property

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
   Me._appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Returns a cached or freshly queried result for the given filters; the requested ProductTypeID
  ''' is always passed to ApplyLinq on the returned item, including cache hits.
  ''' </summary>
  Public Function [Get](
  Optional ByVal DBSearchText As String = Nothing,
  Optional ByVal ProductionListID As Integer? = Nothing,
  Optional ByVal ProductTypeID As Integer? = Nothing
  ) As CacheItem
   Dim resultItem As New CacheItem(DBSearchText, ProductionListID, ProductTypeID)

   Dim exceptionPosition As String = Nothing

   ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

   Try

    ' Count is read once, so each entry present at the start is taken exactly once; only unexpired
    ' entries are added back, which drops expired ones.
    For n = 1 To CacheItemList.Count
     Dim cI As CacheItem = Nothing
     If CacheItemList.TryTake(cI) AndAlso cI.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cI)
    Next

    ' Entries with the latest expiry are checked first, so the newest matching result wins.
    For Each item As CacheItem In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
     ' A row-capped result only holds part of its query's rows, so it is reused only when all
     ' three filters match exactly.
     If item.IsMaxRows Then
      If item.DBSearchText.ExactMatch(DBSearchText) AndAlso
       item.ProductionListID.ExactMatch(ProductionListID) AndAlso
       item.ProductTypeID.ExactMatch(ProductTypeID) Then
       resultItem = item
       Exit For
      End If
     Else
      ' A complete result cached with no ProductTypeID can serve a request for any product type.
      ' VB string equality treats Nothing and "" as equal.
      If item.DBSearchText = DBSearchText Then
       If item.ProductionListID.ExactMatch(ProductionListID) Then
        If item.ProductTypeID Is Nothing OrElse item.ProductTypeID.ExactMatch(ProductTypeID) Then
         resultItem = item
         Exit For
        End If
       End If
      End If
     End If
    Next

    ' MasterData is still Nothing only when no cached entry matched, because resultItem is then
    ' the new item built above.
    If resultItem.MasterData Is Nothing Then

     ' Tick-based ID, so two items created within the same tick would share an ID and CacheExists
     ' would report False for both.
     resultItem.CacheItemID = DateTime.Now.Ticks
     resultItem.ProcName = "usp_GetProductionListItem_ReturnToStock"
     resultItem.RootName = "ProductionListItem_ReturnToStock"
     resultItem.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
     resultItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductionListItem_ReturnToStock)
     resultItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductionListItem_ReturnToStock)
     resultItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductionListItem_ReturnToStock)

     Dim conn As New ZALRONOR.Common.DAL.Framework.Connection
     Dim cmd As SqlCommand
     Dim SDA As New SqlDataAdapter
     Dim dt As New DataTable
     Dim dirtyStartTicks As Long = Date.Now.Ticks
     resultItem.Parameters = resultItem.SQLParameters

     Try

      ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

      conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
      cmd = New SqlCommand With {
       .Connection = conn.Conn,
       .CommandType = CommandType.StoredProcedure,
       .CommandTimeout = resultItem.QueryTimeout,
       .CommandText = resultItem.ProcName
      }
      cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
      SDA.SelectCommand = cmd
      dt.BeginLoadData()
      SDA.Fill(dt)
      dt.EndLoadData()

      Dim rowCount = dt.Rows.Count

      ' Example: with MaxRows 500 and 520 rows returned, IsMaxRows is set and only the first 500
      ' rows are kept.
      If rowCount > resultItem.MaxRows Then
       resultItem.IsMaxRows = True
       dt = dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
      End If

      resultItem.MasterData = dt

      ' Only a successful fill is cached; on an exception the item is finalised with the error and
      ' never enters the list.
      CacheItemList.Add(resultItem)
      resultItem.Finalise(exceptionPosition, dirtyStartTicks)
     Catch ex As SqlException
      resultItem.Finalise(exceptionPosition, dirtyStartTicks,, , ex)
     Catch ex As Exception
      resultItem.Finalise(exceptionPosition, dirtyStartTicks, , ex)
     Finally
      If conn IsNot Nothing Then
       conn.CloseConn()
      End If
      conn.Dispose()
      SDA.Dispose()
     End Try
     ' A failed query returns its error-bearing item without the max-rows callback or ApplyLinq.
     If Not resultItem.Success Then Return resultItem
    End If

    ' Runs for both fresh and cached capped results, so the callback fires on every capped read.
    If resultItem.IsMaxRows Then
      ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
    End If

    Return resultItem.ApplyLinq(ProductTypeID)
   Finally
    ' Hide is always invoked, even on a cache hit where Show was never called.
    ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
   End Try

  End Function

  ''' <summary>
  ''' Saves a returned quantity and location for an item; the ID is sent both in and out, and the
  ''' value returned by the procedure becomes ReturnValue.
  ''' </summary>
  Public Function Save(
  ByVal ActualItemQty As Decimal?,
  ByVal ProductionListItemID As Integer?,
  ByVal StockLocationID As Integer?
  ) As ProcResult

   Dim procResult As ProcResult, parameters As New List(Of SqlParameter)
   Dim exceptionPosition As String = Nothing

   ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now


   Try
    parameters.Add(ParameterHelper.CreateParameter("ActualItemQty", SqlDbType.Decimal, ParameterDirection.Input, ActualItemQty))
    parameters.Add(ParameterHelper.CreateParameter("ProductionListItemID", SqlDbType.Int, ParameterDirection.InputOutput, ProductionListItemID))
    parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

    procResult = New ProcResult With {
        .ProcName = "usp_SaveProductionListItem_ReturnToStock",
        .RootName = "ProductionListItem_ReturnToStock",
        .Parameters = parameters,
        .ProcType = Enums.ProcType.SAVE,
        .PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
    }

    ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

    Dim conn As New Connection, cmd As SqlCommand
    Dim dirtyStartTicks As Long = DateTime.Now.Ticks

    Try
     conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
     cmd = New SqlCommand With {
      .Connection = conn.Conn,
      .CommandType = CommandType.StoredProcedure,
      .CommandTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductionListItem_ReturnToStock),
      .CommandText = procResult.ProcName
     }
     cmd.Parameters.AddRange(parameters.ToArray)
     cmd.ExecuteNonQuery()

     ' A DBNull output is turned into an exception, which the general catch below records through
     ' Finalise.
     If cmd.Parameters("@ProductionListItemID").Value Is DBNull.Value Then
      Throw New Exception("No value was returned for ProductionListItemID")
     Else
      procResult.ReturnValue = CType(cmd.Parameters("@ProductionListItemID").Value, Integer?)
     End If


     procResult.Finalise(exceptionPosition, dirtyStartTicks)

    Catch ex As SqlException
     procResult.Finalise(exceptionPosition, dirtyStartTicks, , , ex)
    Catch ex As Exception
     procResult.Finalise(exceptionPosition, dirtyStartTicks, , ex)
    Finally
     ' Related caches are cleared even when the save fails, so later reads always go back to the
     ' database.
     CacheExpiry.ExpireSaveRelatedCache()
     If conn IsNot Nothing Then
      conn.CloseConn()
     End If
     conn.Dispose()
    End Try

    Return procResult
   Finally
    ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
   End Try
  End Function

 End Class

End Namespace
