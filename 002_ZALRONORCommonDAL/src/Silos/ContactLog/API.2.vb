' Serves contact log rows from an in-memory cache held by each API instance. Get first drops
' expired entries and reuses the entry with the latest expiry. Only when no entry is left does it
' run usp_Get_ContactLog, cap the rows and cache the table. That load does not depend on the
' caller's arguments. Each call then passes the cached item to CacheItem.ApplyLinq, which returns
' a new item holding only the rows that match the caller's client, contact, log and supplier IDs.
' Callers must reuse one API instance for the cache to help.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared store of loaded items; each Get call removes expired ones and adds at most one new
    ''' item.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ContactLog"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so zero matches or duplicates give
    ''' False; IDs are Now.Ticks values taken at load time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The four arguments only filter rows in memory through ApplyLinq; they are never sent to the
    ''' database.
    ''' </summary>
    Public Function [Get](ClientID As Integer?, ContactID As Integer?, ContactLogID As Integer?, SupplierID As Integer?) As CacheItem

      Dim dbCacheItem As New CacheItem()
      Dim debugStr As String = Nothing

      Try
        ' Count is read once, so each item present at the start is taken once: unexpired items are
        ' put back and expired ones dropped, e.g. three items with one expired leave two.
        For n = 1 To CacheItemList.Count
          Dim oldItem As CacheItem = Nothing
          If CacheItemList.TryTake(oldItem) AndAlso oldItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(oldItem)
        Next
        ' Picks the item with the latest expiry; on an empty list the fresh CacheItem stays, and
        ' its Nothing MasterData forces the database load below.
        For Each item In (From s In CacheItemList Order By s.ExpiryDateTime Descending)
          dbCacheItem = item
          Exit For
        Next

        If dbCacheItem.MasterData Is Nothing Then

          dbCacheItem.CacheItemID = Now.Ticks
          dbCacheItem.ProcName = "usp_Get_ContactLog"
          dbCacheItem.RootName = "ContactLog"
          dbCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          dbCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(13974)
          dbCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(13974)
          dbCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(13974)

          Dim oConn As New ZALRONOR.Common.DAL.Framework.Connection
          Dim oCmd As SqlClient.SqlCommand
          Dim oDataAdapter As New SqlClient.SqlDataAdapter
          Dim oDataTable As New DataTable

          Dim timeStart As Long = Date.Now.Ticks

          ' The parameters come from this fresh item, whose four IDs are Nothing, so the procedure
          ' receives the same values whatever the caller asked for.
          dbCacheItem.Parameters = dbCacheItem.SQLParameters

          Try

            ' Null-conditional Invoke skips the callback when none is assigned; the matching hide
            ' runs in the outer Finally on every exit, cache hits included.
            RENNONOR.ShowDALHourGlass?.Invoke()

            oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

            oCmd = New SqlCommand() With {
                    .Connection = oConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = dbCacheItem.QueryTimeout,
                    .CommandText = dbCacheItem.ProcName
                    }

            oCmd.Parameters.AddRange(dbCacheItem.SQLParameters.ToArray())
            oDataAdapter.SelectCommand = oCmd

            ' BeginLoadData suspends notifications and constraint checks while Fill adds rows, and
            ' EndLoadData restores them.
            oDataTable.BeginLoadData()
            oDataAdapter.Fill(oDataTable)
            oDataTable.EndLoadData()

            Dim rowCount As Integer = oDataTable.Rows.Count
            ' Rows beyond MaxRows are cut and the item flagged, e.g. MaxRows 500 with 620 rows
            ' keeps the first 500 and sets IsMaxRows; a Nothing MaxRows means no cap.
            If dbCacheItem.MaxRows IsNot Nothing AndAlso rowCount > dbCacheItem.MaxRows Then
              dbCacheItem.IsMaxRows = True
              oDataTable = (From row In oDataTable Take dbCacheItem.MaxRows).CopyToDataTable
            End If

            dbCacheItem.MasterData = oDataTable

            ' Cached before Finalise, so later calls reuse this table until its ExpiryDateTime
            ' passes.
            CacheItemList.Add(dbCacheItem)

            dbCacheItem.Finalise(debugStr, timeStart, Nothing, Nothing, Nothing)

          Catch ex1 As SqlException
            dbCacheItem.Finalise(debugStr, timeStart, Nothing, Nothing, ex1)
          Catch ex2 As Exception
            dbCacheItem.Finalise(debugStr, timeStart, Nothing, ex2, Nothing)
          Finally
            oConn.CloseConn()
            oConn.Dispose()
            oDataAdapter.Dispose()
          End Try

          ' A failed load returns the unfiltered item at once, skipping the max-rows callback and
          ' filtering.
          If dbCacheItem.Success = False Then
            Return dbCacheItem
          End If

        End If

        If dbCacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(dbCacheItem)
        End If

        ' Filtering builds a new item, so the cached table is left unchanged; IsMaxRows is copied
        ' over because ApplyLinq does not carry it.
        Dim filteredItem As CacheItem = dbCacheItem.ApplyLinq(ClientID, ContactID, ContactLogID, SupplierID)
        filteredItem.IsMaxRows = dbCacheItem.IsMaxRows
        Return filteredItem

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  ''' <summary>
  ''' Cache entry whose four nullable IDs serve as stored-procedure parameters and as filter values.
  ''' </summary>
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property ContactID As Integer?
    Public Property ContactLogID As Integer?
    Public Property SupplierID As Integer?

    ''' <summary>
    ''' Builds a new list of four Int input parameters on every read, so each command gets its own
    ''' parameter objects.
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
    ''' Returns a new item that takes its IDs from the arguments rather than this item, copies the
    ''' cache metadata, and holds only the matching rows of MasterData.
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
          ' A Nothing argument matches every row, and a set one keeps only rows whose column
          ' equals it. Rows with a null column are dropped because the nullable comparison yields
          ' Nothing. E.g. ClientID 7 with the rest Nothing keeps only rows where CLIENTID is 7.
          query = From row In MasterData
                  Where (If(FilteredItem.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = FilteredItem.ClientID)) _
                  AndAlso (If(FilteredItem.ContactID Is Nothing, True, row.Field(Of Integer?)(Fields.CONTACTID) = FilteredItem.ContactID)) _
                  AndAlso (If(FilteredItem.ContactLogID Is Nothing, True, row.Field(Of Integer?)(Fields.CONTACTLOGID) = FilteredItem.ContactLogID)) _
                  AndAlso (If(FilteredItem.SupplierID Is Nothing, True, row.Field(Of Integer?)(Fields.SUPPLIERID) = FilteredItem.SupplierID))
                  Select row

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ContactLog", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is a
        ' Clone: the same columns with no rows.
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
