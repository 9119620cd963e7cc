' Returns the SMS alert recipient list as a CacheItem, served from the in-memory cache when an
' unexpired copy exists and otherwise loaded from a parameterless stored procedure. Get first
' drops expired items from CacheItemList, then takes the entry with the latest expiry. Only when
' none remains does it open a connection, fill a DataTable, cap it at MaxRows and add the result
' to the cache.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers

Namespace Silos.Config_SMSAlertRecipientList

  Public Class API

    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config_SMSAlertRecipientList"

    ''' <summary>
    ''' True only when exactly one cached item carries this id; duplicates give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get]() As CacheItem

      Dim res As New CacheItem
      res.ProcName = "usp_System_GetConfig_SMSAlertRecipientList"
      res.RootName = "Config_SMSAlertRecipientList"
      res.RootDisplayName = "Config_SMSAlertRecipientList"
      Dim spName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        'Clear outdated cache
        Dim target As CacheItem = Nothing
        ' The loop bound is read once, so each item present at the start is taken exactly once and
        ' re-added items are not revisited. With three items, one expired, two remain.
        For i As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(target) AndAlso target.ExpiryDateTime > Date.Now Then CacheItemList.Add(target)
        Next

        'Get the latest version of the cache
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          res = item
          Exit For
        Next

        'If the cache does not exist, then retrieve it
        If res.MasterData Is Nothing Then

          ' The current tick count becomes the id that the default property looks up.
          res.CacheItemID = Date.Now.Ticks
          res.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(21481)
          res.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(21481)
          res.MaxRows = RENNONOR.DataLayer.GetMaxRows(21481)

          Dim localCon As New DAL.Framework.Connection
          Dim localCmd As SqlClient.SqlCommand
          Dim localAdap As New SqlClient.SqlDataAdapter
          Dim localDt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          res.Parameters = res.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not localCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(localCon.ConnectionError)

            localCmd = New SqlClient.SqlCommand
            With localCmd
              .Connection = localCon.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = res.QueryTimeout
              .CommandText = res.ProcName
              .Parameters.AddRange(res.SQLParameters.ToArray)
            End With

            localAdap.SelectCommand = localCmd
            localDt.BeginLoadData()
            localAdap.Fill(localDt)
            localDt.EndLoadData()

            ' With MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows is set.
            If localDt.Rows.Count > res.MaxRows Then
              res.IsMaxRows = True
              localDt = localDt.AsEnumerable.Take(res.MaxRows).CopyToDataTable
            End If

            res.MasterData = localDt
            CacheItemList.Add(res)
            res.Finalise(spName, startTicks, Nothing, Nothing, Nothing)

          Catch ex As SqlClient.SqlException
            res.Finalise(spName, startTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            res.Finalise(spName, startTicks, Nothing, ex, Nothing)
          Finally

            If Not localCon Is Nothing Then localCon.CloseConn()
            localCon.Dispose()
            localAdap.Dispose()

          End Try

          ' A failed fetch returns here and skips the max-rows handler; it was never cached, since
          ' Add follows a successful fill.
          If Not res.Success Then Return res

        End If

        ' Reached for both fresh and cached results, so a truncated entry raises the handler on
        ' every cache hit.
        If res.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(res)
        End If

        Return res

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
