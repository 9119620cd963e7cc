Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.PurchaseOrderLine_GridList

  ''' <summary>
  ''' Per-instance cache of grid rows for usp_GetPurchaseOrderLine_GridList, matched on
  ''' PurchaseOrderID; every call checks the cache before going to the database.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "PurchaseOrderLine_GridList"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one entry carries the id, so an absent id or a duplicate both
        ' give False.
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached entry with a matching PurchaseOrderID, or else runs the procedure. A failed
    ''' fetch is never added to the cache and comes back with Success False.
    ''' </summary>
    Public Function [Get](Optional PurchaseOrderID As Integer? = Nothing) As CacheItem

      Dim retVal As CacheItem
      ' Starts with no MasterData, so if no cached entry matches, the MasterData check below
      ' triggers the fetch.
      Dim dataItemFound As CacheItem = New CacheItem(PurchaseOrderID)
      Dim errText As String = Nothing

      ' Updated on every call, including cache hits.
      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

        'Remove any expired CacheItems in the list
        For n = 1 To CacheItemList.Count
          Dim toRemove As CacheItem = Nothing
          If CacheItemList.TryTake(toRemove) AndAlso toRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(toRemove)
        Next

        'Check if a cache item list exists
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' Entries are visited latest expiry first, so the freshest match wins. Here truncated
          ' and complete entries are reused under the same single-key rule.
          If item.IsMaxRows Then
            'The MaxRows for this call was exceeded, were all parameters specified in both queries?
            If GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
              dataItemFound = item
              Exit For
            End If
          Else
            'The MaxRows for this call was not exceeded, does minimum criteria for this query match any cached items
            If Not GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
              Continue For
            End If
            dataItemFound = item
            Exit For
          End If
        Next

        'No cache item found in the list then go get data
        If dataItemFound.MasterData Is Nothing Then

          'Create static items
          dataItemFound.CacheItemID = (DateTime.Now.Ticks)
          dataItemFound.ProcName = "usp_GetPurchaseOrderLine_GridList"
          dataItemFound.RootName = "PurchaseOrderLine_GridList"
          dataItemFound.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          ' Timeout, expiry and row cap are read with one shared key, so all three follow the same
          ' configuration entry.
          dataItemFound.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_GridList)
          dataItemFound.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_GridList)
          dataItemFound.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_GridList)

          'Set up connection and command
          Dim dbConnection As New Connection
          Dim sqlcmd As SqlClient.SqlCommand
          Dim sqlAdaptor As New SqlClient.SqlDataAdapter
          Dim masterData As New DataTable
          ' Taken before the connection opens, so the logged duration includes connect time.
          Dim performanceStartDateTime As Long = DateTime.Now.Ticks

          'Set parameter values
          dataItemFound.Parameters = dataItemFound.SQLParameters

          Try
            ' Shown only on a cache miss, but hidden in the outer Finally on every path.
            RENNONOR.ShowDALHourGlass?.Invoke()

            'Create and open connection
            dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

            'Set up command object
            sqlcmd = New SqlClient.SqlCommand() With {
                .Connection = dbConnection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = dataItemFound.QueryTimeout,
                .CommandText = dataItemFound.ProcName
            }

            'Add parameters
            sqlcmd.Parameters.AddRange(dataItemFound.SQLParameters.ToArray)

            'Associate command with Data Adaptor
            sqlAdaptor.SelectCommand = sqlcmd

            'Fill DataTable - Performance Sensitive
            masterData.BeginLoadData()
            ' EndLoadData turns constraints back on and can throw if the loaded rows break them;
            ' the general Catch records that.
            sqlAdaptor.Fill(masterData)
            masterData.EndLoadData()

            'Check if data exceeds MaxRows
            Dim rowCount As Integer = masterData.Rows.Count
            ' The cap is applied after the full fill. Example: MaxRows 500 and 730 rows returned
            ' keeps the first 500 and sets IsMaxRows. With MaxRows 0 and any rows, CopyToDataTable
            ' throws on the empty sequence.
            If rowCount > dataItemFound.MaxRows Then
              dataItemFound.IsMaxRows = True
              masterData = masterData.AsEnumerable.Take(dataItemFound.MaxRows).CopyToDataTable
            End If

            'Finalise
            dataItemFound.MasterData = masterData
            ' Only reached after a successful fill, so failed queries never enter the cache.
            CacheItemList.Add(dataItemFound)
            dataItemFound.Finalise(errText, performanceStartDateTime, Nothing, Nothing, Nothing)

          Catch ex As SqlClient.SqlException
            ' SQL errors go in the fifth argument and all other errors in the fourth.
            dataItemFound.Finalise(errText, performanceStartDateTime, Nothing, Nothing, ex)
          Catch ex As Exception
            dataItemFound.Finalise(errText, performanceStartDateTime, Nothing, ex, Nothing)
          Finally
            'Close and dispose of connection, command and data adaptor
            dbConnection?.CloseConn()
            dbConnection.Dispose()
            sqlAdaptor.Dispose()
          End Try

          ' A failed fetch returns here and skips the MaxRows handler. The outer Finally still
          ' hides the hourglass.
          If Not dataItemFound.Success Then
            'No data therefore exit without further processing
            Return dataItemFound
          End If
        End If

        If dataItemFound.IsMaxRows Then
          ' Runs for cache hits as well as fresh fetches, so the handler fires every time
          ' truncated data is returned.
          RENNONOR.HandleDALIsMaxRows?.Invoke(dataItemFound)
        End If

        retVal = dataItemFound
      Finally
        ' Runs on every exit, including the early Return and exceptions from the cache scan.
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try
      Return retVal

    End Function

  End Class

End Namespace
