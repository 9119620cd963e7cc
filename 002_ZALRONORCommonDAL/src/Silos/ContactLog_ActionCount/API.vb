' Serves the contact log action count from an in-memory cache held by each API instance. Get drops
' expired entries and reuses the entry with the latest expiry. When none is left, it runs
' usp_GetContactLog_ActionCount without parameters, caps the rows and caches the table. The cached
' item itself is returned, with no filtering per caller.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.ContactLog_ActionCount
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ContactLog_ActionCount"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem

      Dim dbCacheItem As New CacheItem()
      Dim debugStr As String = Nothing

      Try

        ' Each item present at the start is taken once and re-added only if its ExpiryDateTime is
        ' still in the future.
        For n = 1 To CacheItemList.Count
          Dim oldItem As CacheItem = Nothing
          If CacheItemList.TryTake(oldItem) AndAlso oldItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(oldItem)
        Next
        ' An empty list leaves the fresh item with Nothing MasterData, which forces the load
        ' below.
        For Each item In (From s In CacheItemList Order By s.ExpiryDateTime Descending)
          dbCacheItem = item
          Exit For
        Next

        If dbCacheItem.MasterData Is Nothing Then

          dbCacheItem.CacheItemID = Now.Ticks
          dbCacheItem.ProcName = "usp_GetContactLog_ActionCount"
          dbCacheItem.RootName = "ContactLog_ActionCount"
          dbCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          ' Timeout, expiry minutes and row cap are looked up per procedure through its DBProcData
          ' enum value.
          dbCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContactLog_ActionCount)
          dbCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContactLog_ActionCount)
          dbCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContactLog_ActionCount)

          Dim oConn As New ZALRONOR.Common.DAL.Framework.Connection
          Dim oCmd As SqlClient.SqlCommand
          Dim oDataAdapter As New SqlClient.SqlDataAdapter
          Dim oDataTable As New DataTable

          Dim timeStart As Long = Date.Now.Ticks

          ' SQLParameters is always an empty list here, so the procedure runs without arguments.
          dbCacheItem.Parameters = dbCacheItem.SQLParameters

          Try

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

            oDataTable.BeginLoadData()
            oDataAdapter.Fill(oDataTable)
            oDataTable.EndLoadData()

            Dim rowCount As Integer = oDataTable.Rows.Count
            ' With MaxRows 100 and 130 rows returned, the first 100 are kept and IsMaxRows is set;
            ' a Nothing MaxRows means no cap.
            If dbCacheItem.MaxRows IsNot Nothing AndAlso rowCount > dbCacheItem.MaxRows Then
              dbCacheItem.IsMaxRows = True
              oDataTable = (From row In oDataTable Take dbCacheItem.MaxRows).CopyToDataTable
            End If

            dbCacheItem.MasterData = oDataTable

            ' Cached before Finalise, so later calls reuse this table until it expires.
            CacheItemList.Add(dbCacheItem)

            dbCacheItem.Finalise(debugStr, timeStart, Nothing, Nothing, Nothing)

          Catch ex1 As SqlException
            dbCacheItem.Finalise(debugStr, timeStart, Nothing, Nothing, ex1)
          Catch ex2 As Exception
            dbCacheItem.Finalise(debugStr, timeStart, Nothing, ex2, Nothing)
          Finally
            oConn?.CloseConn()
            oConn.Dispose()
            oDataAdapter.Dispose()
          End Try

          ' A failed load returns before the max-rows callback runs.
          If dbCacheItem.Success = False Then
            Return dbCacheItem
          End If

        End If

        If dbCacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(dbCacheItem)
        End If

        ' This is the same instance held in the cache, so any change a caller makes to it is seen
        ' by later calls until it expires.
        Return dbCacheItem

      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' Cache entry with no query parameters: both parameter lists are always empty.
  ''' </summary>
  Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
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

  End Class

End Namespace
