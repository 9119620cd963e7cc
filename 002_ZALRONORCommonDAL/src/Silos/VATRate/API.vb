' Serves VAT rate rows from an in-memory cache and writes VAT rate changes through stored
' procedures. Get first drops expired entries from CacheItemList, then reuses the entry with the
' latest expiry, and only runs usp_GetVATRate when no usable entry holds data. Save and Delete
' each open their own connection and run one procedure. Their finally blocks call CacheExpiry,
' which clears the list held by RENNONOR.DataLayer.VATRate, so the next Get fetches again. Errors
' are not rethrown; they are passed to Finalise on the returned object. Every public method
' updates RENNONOR.LastActivityDateTime and hides the hourglass callback when it exits.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.VATRate
  Public Class API

    ''' <summary>
    ''' Set once in the constructor and used to open a new connection on every Get, Save and Delete
    ''' call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of cached query results. Get removes and re-adds entries here, and
    ''' CacheExpiry clears it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "VATRate"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this id, so both zero matches and duplicate ids
    ''' give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Returns the cached item, or a newly fetched one, whose MasterData holds the VAT rate table.
    ''' </summary>
    Public Function [Get]() As CacheItem

      Dim currentItem As New CacheItem,
        userName As String = Nothing

      RENNONOR.LastActivityDateTime = Now
      Try
        'check cache expiry
        For n = 1 To CacheItemList.Count
          ' Count is read once when the loop starts, so each item is taken once and put back only
          ' if it has not yet expired; with three items, one of them expired, two remain.
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
        Next

        'Identify cache item
        For Each item In From m In CacheItemList Order By m.ExpiryDateTime Descending
          ' Takes the item that expires last. With an empty cache, currentItem stays the new blank
          ' item, and its Nothing MasterData triggers the fetch below.
          currentItem = item
          Exit For
        Next

        'Get the master data
        If currentItem.MasterData Is Nothing Then

          'Setup the cache item properties
          currentItem.CacheItemID = DateTime.Now.Ticks
          currentItem.ProcName = "usp_GetVATRate"
          currentItem.RootName = "VATRate"
          currentItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          ' Timeout, expiry minutes and row limit are all looked up by this procedure's enum
          ' entry.
          currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVATRate)
          currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVATRate)
          currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVATRate)

          Dim conn As New ZALRONOR.Common.DAL.Framework.Connection(),
                    comm As SqlCommand,
                    sAd As New SqlDataAdapter(),
                    dt As New DataTable()

          Dim fetchStartTime = Now.Ticks
          ' SQLParameters builds a new empty list on each read, so the procedure is called with no
          ' parameters.
          currentItem.Parameters = currentItem.SQLParameters

          Try
            ' The null-conditional call skips the hourglass when no handler is assigned.
            RENNONOR.ShowDALHourGlass?.Invoke()
            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            comm = New SqlCommand() With {.Connection = conn.Conn,
                                          .CommandType = CommandType.StoredProcedure,
                                          .CommandTimeout = currentItem.QueryTimeout,
                                          .CommandText = currentItem.ProcName}

            comm.Parameters.AddRange(currentItem.SQLParameters.ToArray())

            sAd.SelectCommand = comm
            ' BeginLoadData and EndLoadData suspend notifications, index upkeep and constraints
            ' while Fill loads the rows.
            dt.BeginLoadData()
            sAd.Fill(dt)
            dt.EndLoadData()

            'Max rows check
            Dim actualCount As Integer = dt.Rows.Count
            ' With MaxRows 500 and 520 rows returned, the first 500 are kept and IsMaxRows is set.
            If actualCount > currentItem.MaxRows Then
              currentItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(currentItem.MaxRows).CopyToDataTable
            End If

            currentItem.MasterData = dt
            ' The item is cached only when the fill and trim succeed, because an exception skips
            ' this line.
            CacheItemList.Add(currentItem)

            currentItem.Finalise(userName, fetchStartTime)

          Catch ex As SqlException
            ' A SqlException goes in the fifth argument slot and any other exception in the
            ' fourth.
            currentItem.Finalise(userName, fetchStartTime, Nothing, Nothing, ex)
          Catch ex As Exception
            currentItem.Finalise(userName, fetchStartTime, Nothing, ex)
          Finally
            ' The connection and adapter are released whether or not the fill succeeded.
            conn?.CloseConn()
            conn.Dispose()
            sAd.Dispose()
          End Try

          ' A failed fetch returns at once, so the max-rows handler below is not called.
          If Not currentItem.Success Then Return currentItem

        End If

        ' The handler runs for cached items as well, so each Get of a trimmed result raises it
        ' again.
        If currentItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

        Return currentItem

      Finally
        ' This runs on every exit, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveVATRate and returns a ProcResult whose ReturnValue is the VATRateID that the
    ''' procedure reads back.
    ''' </summary>
    Public Function Save(DateFrom As Date?, DateTo As Date?, VATRate As Decimal?, VATRateID As Integer?, VATTypeID As Integer?) As ProcResult

      Dim params As New List(Of SqlParameter),
          userName As String = Nothing

      RENNONOR.LastActivityDateTime = Now
      Try
        params.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
        params.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
        params.Add(ParameterHelper.CreateParameter("VATRate", SqlDbType.Decimal, ParameterDirection.Input, VATRate))
        ' VATRateID is InputOutput, so the procedure receives the given id and can send back an
        ' id.
        params.Add(ParameterHelper.CreateParameter("VATRateID", SqlDbType.Int, ParameterDirection.InputOutput, VATRateID))
        params.Add(ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.Input, VATTypeID))

        Dim result As New ProcResult With {.ProcName = "usp_SaveVATRate",
                                 .RootName = "VATRate",
                                         .Parameters = params,
                                        .ProcType = Enums.ProcType.SAVE,
                                          .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New ZALRONOR.Common.DAL.Framework.Connection(), comm As SqlCommand

        Dim fetchStartTime = Now.Ticks
        Try
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          comm = New SqlCommand() With {.Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveVATRate),
                                        .CommandText = result.ProcName}

          comm.Parameters.AddRange(params.ToArray())
          comm.ExecuteNonQuery()

          ' A DBNull output raises an exception, which the general handler below records as a
          ' failure.
          If comm.Parameters("@VATRateID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for VATRateID")
          End If
          result.ReturnValue = CType(comm.Parameters("@VATRateID").Value, Integer?)

          'Handle success
          result.Finalise(userName, fetchStartTime)

        Catch ex As SqlException
          'Handle SQL Error
          result.Finalise(userName, fetchStartTime, Nothing, Nothing, ex)
        Catch ex As Exception
          'Handle general error
          result.Finalise(userName, fetchStartTime, Nothing, ex)
        Finally
          ' The cache is cleared in the finally block, even when the save fails.
          CacheExpiry.ExpireSaveRelatedCache()
          conn?.CloseConn()
          conn.Dispose()
        End Try
        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteVATRate for one id and returns its outcome as a ProcResult, without
    ''' rethrowing errors.
    ''' </summary>
    Public Function Delete(VATRateID As Integer?) As ProcResult

      Dim params As New List(Of SqlParameter),
          userName As String = Nothing

      RENNONOR.LastActivityDateTime = Now
      Try
        params.Add(ParameterHelper.CreateParameter("VATRateID", SqlDbType.Int, ParameterDirection.Input, VATRateID))

        Dim result As New ProcResult With {.ProcName = "usp_DeleteVATRate",
                                 .RootName = "VATRate",
                                         .Parameters = params,
                                        .ProcType = Enums.ProcType.DELETE,
                                          .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New ZALRONOR.Common.DAL.Framework.Connection(), comm As SqlCommand

        Dim fetchStartTime = Now.Ticks
        Try
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          comm = New SqlCommand() With {.Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteVATRate),
                                        .CommandText = result.ProcName}

          comm.Parameters.AddRange(params.ToArray())
          comm.ExecuteNonQuery()

          'Handle success
          result.Finalise(userName, fetchStartTime)

        Catch ex As SqlException
          'Handle SQL Error
          result.Finalise(userName, fetchStartTime, Nothing, Nothing, ex)
        Catch ex As Exception
          'Handle general error
          result.Finalise(userName, fetchStartTime, Nothing, ex)
        Finally
          ' The cache is cleared even when the delete fails, so the next Get queries the database
          ' again.
          CacheExpiry.ExpireDeleteRelatedCache()
          conn?.CloseConn()
          conn.Dispose()
        End Try
        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class
End Namespace
