Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog
''' <summary>
''' Reads contact log records through usp_GetContactLog, keeping results in CacheItemList until they
''' expire, and deletes records through usp_DeleteContactLog.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ContactLog"

#Region " Constructors "
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region


  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Returns True only when exactly one item has this ID, so two items sharing an ID give
      ' False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](
      Optional ByVal ClientID As Nullable(Of Integer) = Nothing,
      Optional ByVal ContactID As Nullable(Of Integer) = Nothing,
      Optional ByVal ContactLogID As Nullable(Of Integer) = Nothing,
      Optional ByVal SupplierID As Nullable(Of Integer) = Nothing
    ) As CacheItem
    Dim o = New CacheItem(ClientID,ContactID,ContactLogID,SupplierID)
    Dim sessionID As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' pre expire cache items
      For Each itm In CacheItemList.Where(Function(item) item.ExpiryDateTime <= DateTime.Now)
        CacheItemList.TryTake(itm)
      Next
      ' attempt match a cache item
      For Each itm In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' A truncated item may lack rows for other filters, so it only serves a request with
        ' exactly the same filters.
        If itm.IsMaxRows Then
          If GeneralHelpers.ExactMatch(itm.ClientID,ClientID) _
          AndAlso GeneralHelpers.ExactMatch(itm.ContactID,ContactID) _
          AndAlso GeneralHelpers.ExactMatch(itm.ContactLogID,ContactLogID) _
          AndAlso GeneralHelpers.ExactMatch(itm.SupplierID,SupplierID) _
          Then
            o = itm
            Exit For
          End If
        Else
          ' A complete item serves any narrower request. Each filter it was loaded with must
          ' match, and filters it left Nothing do not restrict the match. For example, an item
          ' loaded with ClientID 5 serves ClientID 5 with SupplierID 7.
          If itm.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(itm.ClientID,ClientID) Then
            Continue For
          End If
          If itm.ContactID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(itm.ContactID,ContactID) Then
            Continue For
          End If
          If itm.ContactLogID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(itm.ContactLogID,ContactLogID) Then
            Continue For
          End If
          If itm.SupplierID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(itm.SupplierID,SupplierID) Then
            Continue For
          End If
          o = itm
          Exit For
        End If
      Next
      ' No match was found, so o is still the new item built from the request.
      If o.MasterData Is Nothing Then
        o.CacheItemID = DateTime.Now.Ticks
        o.ProcName = "usp_GetContactLog"
        o.RootName = "ContactLog"
        o.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
        o.QueryTimeout =RENNONOR.DataLayer.GetQueryTimeout(10004)
        o.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(10004)
        o.MaxRows = RENNONOR.DataLayer.GetMaxRows(10004)
        Using conn As New Connection
          Dim command As SqlCommand 
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim procExecStartTicks = DateTime.Now.Ticks
          
          o.Parameters = o.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            command = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = o.QueryTimeout,
              .CommandText = o.ProcName}
            command.Parameters.AddRange(o.SQLParameters.ToArray)
            adapter.SelectCommand = command
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()
            ' Example: with MaxRows 500 and 800 rows returned, the first 500 are kept and the item
            ' is flagged.
            If dt.Rows.Count > o.MaxRows Then
              o.IsMaxRows = True
              dt = dt.AsEnumerable.Take(o.MaxRows).CopyToDataTable()
            End If
            o.MasterData = dt
            ' Only a successful fill is cached. A failure goes to Finalise and is never added.
            CacheItemList.Add(o)
            o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, Nothing)
          Catch exSql As SqlException
            o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, exSql)
          Catch ex As Exception
            o.Finalise(sessionID,procExecStartTicks, Nothing, ex, Nothing)
          Finally
            conn.CloseConn()
            adapter.Dispose()
          End Try
        End Using
        ' A failed load is returned as is, without the max-rows handler or ApplyLinq.
        If Not o.Success Then
          Return o
        End If
      End If
      If o.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(o)
      Return o.ApplyLinq(ClientID,ContactID,ContactLogID,SupplierID)
    Finally
      ' This runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function  

  ''' <summary>
  ''' Errors raised while connecting or executing are recorded in the result by Finalise rather than
  ''' thrown.
  ''' </summary>
  Public Function Delete(ByVal ContactLogID As Nullable(Of Integer)) As ProcResult
    Dim o As ProcResult
    Dim sqlParameters As New List(Of SqlParameter)
    Dim sessionID As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' set parameters
      sqlParameters.Add(ParameterHelper.CreateParameter("ContactLogID",SqlDbType.Int, ParameterDirection.Input, ContactLogID))
      o = New ProcResult With {
        .ProcName = "usp_DeleteContactLog",
        .RootName = "ContactLog",
        .Parameters = sqlParameters,
        .ProcType = ProcType.DELETE,
        .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
      }
      RENNONOR.ShowDALHourGlass?.Invoke()
      Using conn As New Connection
        Dim command As SqlCommand 
        Dim procExecStartTicks = DateTime.Now.Ticks
        Try
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          command = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(10065), .CommandText = o.ProcName}
          command.Parameters.AddRange(sqlParameters.ToArray)
          command.ExecuteNonQuery()
          o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, Nothing)
        Catch exSql As SqlException
          o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, exSql)
        Catch ex As Exception
          o.Finalise(sessionID,procExecStartTicks, Nothing, ex, Nothing)
        Finally
          ' This runs in Finally, so the related caches are emptied even when the delete fails.
          CacheExpiry.ExpireDeleteRelatedCache
          conn.CloseConn()
        End Try
      End Using
      Return o
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
