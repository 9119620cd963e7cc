' Reads and writes addresses through stored procedures and keeps fetched results in an in-memory
' cache keyed by the requested AddressID. Get purges expired entries from CacheItemList and reuses
' the matching entry that expires last. Otherwise it runs usp_GetAddress, caps the rows at MaxRows
' and caches the new item. Save sends every address field to usp_SaveAddress and reads AddressID
' back from its input-output parameter into a ProcResult. After each attempt it calls
' CacheExpiry.ExpireSaveRelatedCache. Both methods report errors through Finalise on the returned
' object and bracket the database work with the RENNONOR hourglass callbacks.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.Address
  Public Class API

#Region " Constructor & Enums "

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Data Access Methods"

    ''' <summary>
    ''' A Nothing AddressID goes to the CacheItem constructor unchanged and is also the key compared
    ''' against cached entries.
    ''' </summary>
    Public Function [Get](Optional AddressID As Integer? = Nothing) As CacheItem
      Dim item As New CacheItem(AddressID)
      Dim UserNameForAudit As String = Nothing
      ' Stamped on every call, including cache hits.
      Common.Helpers.RENNONOR.LastActivityDateTime = Now

      Try

        'precheck - are there any expired records we can remove ?
        Dim ExpiredItems = From itm In Me.CacheItemList Where DateTime.Compare(itm.ExpiryDateTime, Now) <= 0
        If ExpiredItems.Any() Then
          ' The bound is fixed at the starting count, so one pass cycles each existing entry
          ' through the FIFO collection once. A failed TryTake stops the pass.
          For i = 1 To CacheItemList.Count
            Dim takenItm As CacheItem = Nothing
            If Not CacheItemList.TryTake(takenItm) Then Exit For
            ' An entry is kept only while its expiry lies in the future.
            If DateTime.Compare(takenItm.ExpiryDateTime, Now) > 0 Then CacheItemList.Add(takenItm)
          Next
        End If

        'find latest version in cache
        Dim FindVersion = From itm In Me.CacheItemList Order By itm.ExpiryDateTime Descending
        ' Entries are scanned from the latest expiry down. Both the IsMaxRows branch and the
        ' normal branch accept only an entry that passes ExactMatch against the requested
        ' AddressID, so an entry that fails it is never reused. The first match wins.
        For Each itemVersion In FindVersion
          If itemVersion.IsMaxRows Then
            If Common.Helpers.GeneralHelpers.ExactMatch(itemVersion.AddressID, AddressID) Then
              item = itemVersion
              Exit For
            End If
          Else
            If Not Common.Helpers.GeneralHelpers.ExactMatch(itemVersion.AddressID, AddressID) Then
              Continue For
            End If
            item = itemVersion
            Exit For
          End If
        Next

        'no data cached - we need to fetch
        If item.MasterData Is Nothing Then

          ' Reached when no match was found, because a cached entry always has MasterData set
          ' before it is added. The tick count becomes the ID that CacheExists checks.
          item.CacheItemID = Now.Ticks
          item.ProcName = "usp_GetAddress"
          item.RootName = "Address"
          item.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
          item.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAddress)
          item.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAddress)
          ' The timeout, lifetime and row cap all come from the usp_GetAddress data-layer
          ' settings.
          item.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAddress)

          Dim conn As New Connection
          Dim comm As SqlClient.SqlCommand
          Dim adapt As New SqlClient.SqlDataAdapter
          Dim table As New DataTable
          Dim dbCallTicks = Now.Ticks

          ' A fresh list is built on each SQLParameters read, so the command receives a separate
          ' list from the one stored in Parameters.
          item.Parameters = item.SQLParameters

          Try
            ' Shown only when fetching; the outer Finally hides it whether the result came from
            ' cache or from the database.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

            comm.Parameters.AddRange(item.SQLParameters.ToArray)
            adapt.SelectCommand = comm

            table.BeginLoadData()
            ' BeginLoadData and EndLoadData suspend notifications, indexing and constraints for
            ' the duration of Fill.
            adapt.Fill(table)
            table.EndLoadData()

            'MaxRows check
            If table.Rows.Count > item.MaxRows Then
              ' Example: with MaxRows 100 and 150 rows returned, the cached table holds the first
              ' 100 rows and IsMaxRows is True.
              item.IsMaxRows = True
              table = table.AsEnumerable.Take(item.MaxRows).CopyToDataTable()
            End If

            item.MasterData = table
            ' The item joins the cache only after its table is assigned.
            Me.CacheItemList.Add(item)

            'log and handle error condition
            item.Finalise(UserNameForAudit, dbCallTicks, Nothing, Nothing, Nothing)

          Catch ex As SqlClient.SqlException
            'log and handle error condition
            item.Finalise(UserNameForAudit, dbCallTicks, Nothing, Nothing, ex)

          Catch ex As Exception
            'log and handle error condition
            item.Finalise(UserNameForAudit, dbCallTicks, Nothing, ex, Nothing)

          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapt.Dispose()

          End Try

          ' Success is checked after Finalise; a failed fetch returns here and skips the max-rows
          ' callback.
          If Not item.Success Then
            Return item
          End If

        End If

        ' Fires for cache hits too whenever the stored result was truncated.
        If item.IsMaxRows Then
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
        End If

        Return item

      Finally

        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    ''' <summary>
    ''' AddressID travels both ways: the value passed in is sent to the procedure, and the
    ''' procedure's output value becomes ReturnValue.
    ''' </summary>
    Public Function Save(Address1 As String, Address2 As String, Address3 As String, AddressID As Integer?, Country As String, County As String, Postcode As String, Town As String) As ProcResult
      'parameters
      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim UserNameForAudit As String = Nothing
      Common.Helpers.RENNONOR.LastActivityDateTime = Now

      Try
        'Address1
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
        'Address2
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
        'Address3
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
        'AddressID
        parameters.Add(Helpers.ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.InputOutput, AddressID))
        'Country
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, ParameterDirection.Input, Country))
        'County
        parameters.Add(Helpers.ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
        'Postcode
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, ParameterDirection.Input, Postcode))
        'Town
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))

        ' This object and the parameters are built before the inner Try. An exception while
        ' building them reaches the caller uncaught, though the hourglass is still hidden.
        Dim item As New ProcResult With {.ProcName = "usp_SaveAddress", .RootName = "Address", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim comm As SqlClient.SqlCommand
        Dim dbCallTicks = Now.Ticks

        Try
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          ' The timeout comes from the usp_SaveAddress setting rather than from a cache item.
          comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAddress), .CommandText = item.ProcName}
          comm.Parameters.AddRange(parameters.ToArray)
          comm.ExecuteNonQuery()

          'return parameters
          If comm.Parameters("@AddressID").Value Is DBNull.Value Then
            ' A DBNull output becomes an exception so that the general Catch reports it through
            ' Finalise; ReturnValue then stays unset.
            Throw New Exception("No value was returned for AddressID")
          Else
            ' The boxed Integer output unboxes directly into Integer?.
            item.ReturnValue = DirectCast(comm.Parameters("@AddressID").Value, Integer?)
          End If

          'log
          item.Finalise(UserNameForAudit, dbCallTicks, Nothing, Nothing, Nothing)

        Catch ex As SqlClient.SqlException
          item.Finalise(UserNameForAudit, dbCallTicks, Nothing, Nothing, ex)

        Catch ex As Exception
          item.Finalise(UserNameForAudit, dbCallTicks, Nothing, ex, Nothing)

        Finally

          ' Being in Finally, this runs after a failed save as well as a successful one, and
          ' before the connection is closed.
          CacheExpiry.ExpireSaveRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()

        End Try

        ' Errors from the database block are recorded on item, so the caller inspects the
        ' ProcResult rather than catching exceptions.
        Return item
      Finally
        'Exit ShowHourGlass
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

#End Region

#Region "Access Source Cache Information"

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Address"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only for exactly one entry with this ID; zero matches or duplicate IDs both yield
        ' False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

  End Class

End Namespace
