' Reads contact-log rows through a stored procedure, keeps each result in an in-memory cache, and
' deletes contact logs. Get first drops expired cache items, then looks for a cached result whose
' load filters cover the request. On a miss it fills a DataTable from the database and caches it.
' It then returns a new item filtered to the request through CacheItem.ApplyLinq, so the cached
' table itself is never handed out. Delete runs the delete procedure and then clears related
' caches through CacheExpiry. Both methods update LastActivityDateTime and wrap their work in the
' hourglass callbacks.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog
Public Class API

  ''' <summary>
  ''' These credentials open the connection for every query and delete this instance runs.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' BlockingCollection allows concurrent use; Get prunes it by taking items out and adding them
  ''' back.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ContactLog"

#Region " Constructors "
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region


  ''' <summary>
  ''' Default property, so it can be read as instance(id). It is True only when exactly one cached
  ''' item has that id, so no match or a duplicate id both give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' A filter passed as Nothing means no restriction on that column, both when loading and when
  ''' filtering.
  ''' </summary>
  Public Function [Get](
      Optional ByVal ClientID As Nullable(Of Integer) = Nothing,
      Optional ByVal ContactID As Nullable(Of Integer) = Nothing,
      Optional ByVal ContactLogID As Nullable(Of Integer) = Nothing,
      Optional ByVal SupplierID As Nullable(Of Integer) = Nothing
    ) As CacheItem
    ' o remains this unloaded item unless a cache match replaces it. Its MasterData being Nothing
    ' is what triggers the database load below.
    Dim o = New CacheItem(ClientID,ContactID,ContactLogID,SupplierID)
    Dim sessionID As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' pre expire cache items
      For i = 1 To CacheItemList.Count
        Dim itm As CacheItem = Nothing
        ' The loop runs Count times, as read when it starts, and re-adds only items whose
        ' ExpiryDateTime is still in the future. If TryTake fails because another caller emptied
        ' the list, nothing is re-added.
        If CacheItemList.TryTake(itm) AndAlso itm.ExpiryDateTime > DateTime.Now Then
          CacheItemList.Add(itm)
        End If
      Next
      ' attempt match a cache item
      For Each itm In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' A truncated result holds only the first MaxRows rows of its own query, so filtering it
        ' further could miss rows. For that reason it is reused only for a request with identical
        ' filters.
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
          ' An untruncated item's Nothing filter means it holds every value of that column. Such a
          ' filter is skipped and only the filters it was loaded with are compared. Example: an
          ' item loaded with ClientID 5 and all else Nothing is checked against a request for
          ' ClientID 5 and ContactID 9 on ClientID alone.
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
      If o.MasterData Is Nothing Then
        ' The current tick count gives the new item the id that CacheExists looks up.
        o.CacheItemID = DateTime.Now.Ticks
        o.ProcName = "usp_GetContactLog"
        o.RootName = "ContactLog"
        o.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
        o.QueryTimeout =RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContactLog)
        o.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContactLog)
        o.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContactLog)
        Using conn As New Connection
          Dim command As SqlCommand 
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim procExecStartTicks = DateTime.Now.Ticks
          
          ' Each read of SQLParameters builds new parameter objects, so the set added to the
          ' command below is separate from the one stored here.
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
            ' Example: with MaxRows 1000 and 1500 returned rows, the first 1000 are kept and
            ' IsMaxRows is set. That also limits later reuse to exact-filter requests.
            If dt.Rows.Count > o.MaxRows Then
              o.IsMaxRows = True
              dt = dt.AsEnumerable.Take(o.MaxRows).CopyToDataTable()
            End If
            o.MasterData = dt
            ' The item is cached only after a successful fill; either exception path skips this,
            ' so a failed load is not cached.
            CacheItemList.Add(o)
            o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, Nothing)
          Catch exSql As SqlException
            ' SQL exceptions go in the last Finalise argument and other exceptions in the one
            ' before it.
            o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, exSql)
          Catch ex As Exception
            o.Finalise(sessionID,procExecStartTicks, Nothing, ex, Nothing)
          Finally
            conn.CloseConn()
            adapter.Dispose()
          End Try
        End Using
        ' A failed load is returned unfiltered and skips both the max-rows callback and ApplyLinq.
        If Not o.Success Then
          Return o
        End If
      End If
      ' Fires for truncated items whether they were just loaded or found in the cache.
      If o.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(o)
      Return o.ApplyLinq(ClientID,ContactID,ContactLogID,SupplierID)
    Finally
      ' Runs on every exit, including the early failure return. The show callback, by contrast, is
      ' invoked only on a cache miss.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function  

  ''' <summary>
  ''' Runs the delete procedure for one ContactLogID and returns its ProcResult. Failures are passed
  ''' to Finalise rather than thrown.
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
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteContactLog), .CommandText = o.ProcName}
          command.Parameters.AddRange(sqlParameters.ToArray)
          command.ExecuteNonQuery()
          o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, Nothing)
        Catch exSql As SqlException
          o.Finalise(sessionID,procExecStartTicks, Nothing, Nothing, exSql)
        Catch ex As Exception
          o.Finalise(sessionID,procExecStartTicks, Nothing, ex, Nothing)
        Finally
          ' This runs in Finally, so the related caches are cleared even when the delete fails,
          ' and before the connection closes.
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
  ''' <summary>
  ''' Holds the four filter values that a cached result was loaded with or a caller asked for,
  ''' alongside the rows inherited as MasterData.
  ''' </summary>
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property ContactID As Integer?
    Public Property ContactLogID As Integer?
    Public Property SupplierID As Integer?

    ''' <summary>
    ''' Builds one Int input parameter per filter, including the ones that are Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.Input, ContactLogID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
        Return params
      End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters, so it always has four entries and ApplyLinq always takes its filtering
    ''' branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ClientID As Integer?, ContactID As Integer?, ContactLogID As Integer?, SupplierID As Integer?)
      Me.ClientID = ClientID
      Me.ContactID = ContactID
      Me.ContactLogID = ContactLogID
      Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Returns a new item that carries the requested filters together with this item's id, expiry
    ''' and procedure details. Its rows are a new table, so changes to the result do not reach the
    ''' cached item.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?, ContactID As Integer?, ContactLogID As Integer?, SupplierID As Integer?) As CacheItem

      Dim FilteredItem As New CacheItem(Me.ClientID, Me.ContactID, Me.ContactLogID, Me.SupplierID)

      FilteredItem.ClientID = ClientID
      FilteredItem.ContactID = ContactID
      FilteredItem.ContactLogID = ContactLogID
      FilteredItem.SupplierID = SupplierID

      FilteredItem.CacheItemID = Me.CacheItemID
      FilteredItem.CacheExpiryMins = Me.CacheExpiryMins
      FilteredItem.ExpiryDateTime = Me.ExpiryDateTime
      FilteredItem.ProcName = Me.ProcName
      FilteredItem.RootName = Me.RootName

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim query As IEnumerable(Of DataRow)
        Try
          ' Each clause passes when the requested filter is Nothing and otherwise compares the
          ' column. A row whose column is null gives a Nothing comparison, which Where treats as
          ' False, so that row is excluded.
          query = From row In MasterData
                  Where (If(FilteredItem.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = FilteredItem.ClientID)) _
                  AndAlso (If(FilteredItem.ContactID Is Nothing, True, row.Field(Of Integer?)(Fields.CONTACTID) = FilteredItem.ContactID)) _
                  AndAlso (If(FilteredItem.ContactLogID Is Nothing, True, row.Field(Of Integer?)(Fields.CONTACTLOGID) = FilteredItem.ContactLogID)) _
                  AndAlso (If(FilteredItem.SupplierID Is Nothing, True, row.Field(Of Integer?)(Fields.SUPPLIERID) = FilteredItem.SupplierID))
                  Select row

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ContactLog", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so a match with no rows instead gets Clone:
        ' an empty table with the same columns.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          FilteredItem.MasterData = query.CopyToDataTable()
        Else
          FilteredItem.MasterData = MasterData.Clone
        End If
      Else
        FilteredItem.MasterData = MasterData.Copy
      End If

      Return FilteredItem

    End Function

  End Class

End Namespace
