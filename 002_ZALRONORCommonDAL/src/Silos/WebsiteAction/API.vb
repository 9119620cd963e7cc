' Serves WebsiteAction data through an in-memory cache owned by each API instance. Get first drops
' entries whose expiry has passed, then picks the one that expires last. Only when that yields no
' master data does it run usp_GetWebsiteAction with the stored credentials, cut the rows to the
' configured maximum and cache the new entry. Hourglass delegates, when set, are shown before the
' query and hidden on every exit, and a max-rows handler receives any result that was cut.
Imports System.Collections.Concurrent

Namespace Silos.WebsiteAction
Public Class API

    ''' <summary>
    ''' Server, database, user name and password from here open the connection for each query Get
    ''' runs.
    ''' </summary>
    Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Initialise a new instance of the WebsiteAction API.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region " Cache Management "

    Friend Property CacheItemList As New BlockingCollection(Of ZALRONOR.Common.DAL.Silos.WebsiteAction.CacheItem)
    Friend Property CacheName As String = "WebsiteAction"

    ''' <summary>
    ''' True only when exactly one cached entry carries the ID; no match or duplicate IDs give
    ''' False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Get "

    Public Function [Get]() As ZALRONOR.Common.DAL.Silos.WebsiteAction.CacheItem

        Dim cacheItem As New ZALRONOR.Common.DAL.Silos.WebsiteAction.CacheItem

        ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now()
        Try
            ' Count is read once, so each entry present at the start is taken once. Live entries
            ' rejoin the end of the default queue and expired ones are dropped. With three entries
            ' and one expired, two remain.
            For n = 1 To CacheItemList.Count
                Dim expiredItem As ZALRONOR.Common.DAL.Silos.WebsiteAction.CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now() Then CacheItemList.Add(expiredItem)
            Next
            ' Only the first item of the descending order is kept, which is the entry that expires
            ' last. With an empty cache, the fresh instance created above stays in use.
            For Each latestItem As ZALRONOR.Common.DAL.Silos.WebsiteAction.CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                cacheItem = latestItem

                Exit For
            Next
            ' A query runs whenever no cached entry was found or the chosen one holds no master
            ' data.
            If cacheItem.MasterData Is Nothing Then
                cacheItem.CacheItemID = DateTime.Now().Ticks
                cacheItem.ProcName = "usp_GetWebsiteAction"
                cacheItem.RootName = "WebsiteAction"
                cacheItem.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                cacheItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWebsiteAction)
                cacheItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWebsiteAction)
                cacheItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWebsiteAction)

                Dim zalroNorDataConnection As New ZALRONOR.Common.DAL.Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim dataAdapter As New SqlClient.SqlDataAdapter
                Dim masterdata As New DataTable
                Dim stopwatchLastMilliseconds As Long = DateTime.Now().Ticks
                Dim argumentDescription As String = Nothing

                cacheItem.Parameters = cacheItem.SQLParameters
                Try
                    If ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    End If

                    zalroNorDataConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlCommand = New SqlClient.SqlCommand() With {
                            .Connection = zalroNorDataConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }
                    ' SQLParameters builds an empty list, so the procedure is called with no
                    ' parameters.
                    sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    dataAdapter.SelectCommand = sqlCommand
                    masterdata.BeginLoadData()
                    dataAdapter.Fill(masterdata)
                    masterdata.EndLoadData()

                    'Enforce the MaxRows policy
                    Dim rowCount As Integer = masterdata.Rows.Count
                    ' Example: 1200 rows returned with MaxRows 1000 sets IsMaxRows and keeps the
                    ' first 1000 rows in fill order.
                    If rowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        masterdata = (From row As DataRow In masterdata Take cacheItem.MaxRows).CopyToDataTable
                    End If

                    cacheItem.MasterData = masterdata
                    ' The entry is cached before Finalise runs, so later calls reuse it until its
                    ' expiry passes.
                    CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(argumentDescription, stopwatchLastMilliseconds, Nothing, Nothing, Nothing)
                Catch sqlEx As SqlClient.SqlException
                    cacheItem.Finalise(argumentDescription, stopwatchLastMilliseconds, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    cacheItem.Finalise(argumentDescription, stopwatchLastMilliseconds, Nothing, ex, Nothing)
                Finally
                    If zalroNorDataConnection IsNot Nothing Then
                        zalroNorDataConnection.CloseConn()
                    End If
                    zalroNorDataConnection.Dispose()
                    dataAdapter.Dispose()
                End Try

                ' After a failed query the entry goes back to the caller without the max-rows
                ' handler; the outer Finally still hides the hourglass.
                If Not cacheItem.Success Then Return cacheItem
            End If
            If cacheItem.IsMaxRows Then
                If ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows IsNot Nothing Then
                    ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows.Invoke(cacheItem)
                End If
            End If

            Return cacheItem

        Finally
            ' Runs on every exit from Get, including the early return and cache hits where no show
            ' call was made.
            If ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End If
        End Try

    End Function


#End Region

End Class
End Namespace
