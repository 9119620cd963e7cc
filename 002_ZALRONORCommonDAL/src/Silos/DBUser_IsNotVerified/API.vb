' Reads rows from a stored procedure that takes no parameters and keeps each result in an
' in-memory cache of CacheItem objects. Get first removes expired items from that cache. If any
' items remain, it returns the one with the latest expiry. Only when none remains does it query
' the database, cap the rows, store the new item in the cache and let Finalise record the outcome.
' The constructor takes the database credentials once, and every query uses them. Callbacks on the
' shared helper show and hide a busy indicator and are told when rows were cut.
Imports System.Collections.Concurrent

Namespace Silos.DBUser_IsNotVerified
''' <summary>Encapsulates the InterimCache and main API Calls</summary>
Public Class API

#Region " Constructors / Destructors "

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)

        MyBase.New()
        _appDbCredentials = appDbCredentials

    End Sub


#End Region


#Region " Interim Cache Interface "

    ''' <summary>
    ''' Shared by every call to Get on this instance; BlockingCollection lets the purge take items
    ''' out and add them back.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_IsNotVerified"


#End Region


#Region " Main Public API Calls "


    ''' <summary>
    ''' True only when exactly one cached item carries this ID; IDs are the tick count taken when
    ''' Get built the item.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get]() As CacheItem

        ' Starts empty, so a MasterData of Nothing further down signals that no cached item was
        ' found.
        Dim Result As New CacheItem
        Dim ErrorMessage As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            '' first purge the interim cache
            For i As Integer = 1 To CacheItemList.Count
                ' Runs once for each item counted at the start. The default backing queue takes
                ' from the front and adds at the back, so each original item is checked once and
                ' only unexpired items go back in.
                Dim item As CacheItem = Nothing
                If Not CacheItemList.TryTake(item) Then Exit For
                If item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' now check the cache for existing records
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

                ' Because of the ordering, the first item is the one with the latest
                ' ExpiryDateTime; of items expiring at 10:05 and 10:20, the 10:20 item is returned
                ' and no query runs.
                Result = item
                Exit For

            Next

            If Result.MasterData Is Nothing Then


                ' This tick count is also the ID that CacheExists looks for.
                Result.CacheItemID = DateTime.Now.Ticks
                Result.ProcName = "usp_Permissions_GetDBUser_IsNotVerified"
                Result.RootName = "DBUser_IsNotVerified"
                Result.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                Result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsNotVerified)
                Result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsNotVerified)
                Result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsNotVerified)

                Dim cn As New DAL.Framework.Connection
                Dim Cmd As SqlClient.SqlCommand
                Dim Adapter As New SqlClient.SqlDataAdapter
                Dim Table As New DataTable
                Dim OperationPerformanceTimer As Long = DateTime.Now.Ticks

                ' SQLParameters builds a new empty list on each read, so this list and the one
                ' added to the command are separate objects.
                Result.Parameters = Result.SQLParameters

                Try

                    ' The indicator is shown only when the database is queried, but the outer
                    ' Finally hides it on every path.
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    Cmd = New SqlClient.SqlCommand
                    Cmd.Connection = cn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandTimeout = Result.QueryTimeout
                    Cmd.CommandText = Result.ProcName
                    Cmd.Parameters.AddRange(Result.SQLParameters.ToArray)
                    Adapter.SelectCommand = Cmd
                    Table.BeginLoadData()
                    Adapter.Fill(Table)
                    Table.EndLoadData()

                    '' check records do not exceed max rows
                    Dim RowCount As Integer = Table.Rows.Count
                    ' MaxRows is nullable; when it is Nothing the comparison yields Nothing and no
                    ' rows are cut. With 150 rows and MaxRows 100, IsMaxRows is set and only the
                    ' first 100 rows are kept.
                    If RowCount > Result.MaxRows Then
                        Result.IsMaxRows = True
                        Table = Table.AsEnumerable.Take(Result.MaxRows.Value).CopyToDataTable
                    End If

                    ' The item reaches the cache only after Fill succeeds, so a failed query
                    ' leaves nothing cached and the next call queries again.
                    Result.MasterData = Table

                    ' add the item to the cache
                    CacheItemList.Add(Result)

                    '' finalise 

                    Result.Finalise(ErrorMessage, OperationPerformanceTimer)

                Catch sqlEx As SqlClient.SqlException

                    ' A SQL error goes to Finalise as its fifth argument and any other error as
                    ' its fourth.
                    Result.Finalise(ErrorMessage, OperationPerformanceTimer, , , sqlEx)

                Catch ex As Exception

                    Result.Finalise(ErrorMessage, OperationPerformanceTimer, , ex)

                Finally

                    cn?.CloseConn()
                    cn.Dispose()
                    Adapter.Dispose()

                End Try

                ' A failed load returns at once and skips the max-rows callback.
                If Not Result.Success Then Return Result

            End If

            ' This also fires for items served from the cache, because IsMaxRows stays set on the
            ' stored item.
            If Result.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(Result)

            Return Result

        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

    ''' <summary>
    ''' Set once in the constructor and read each time the cache has nothing to return.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region


End Class
End Namespace
