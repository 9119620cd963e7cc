' Caches the rows returned by the stored procedure usp_Permissions_GetDBUser_ForcedLogOut, keyed
' by an optional DBUserID, in a shared concurrent collection. API.Get first drops expired entries,
' then reuses the newest matching entry, and only on a miss queries the database and stores the
' result. The database result is capped at a configured row limit. CacheItem carries the user ID
' and builds the procedure parameters. Fields names the result columns.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports Microsoft.VisualBasic
Imports System.Linq
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.ComponentModel
Imports System.Data

Namespace Silos.DBUser_ForcedLogOut
#Region "API"
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Holds every cached result for this API instance. The default BlockingCollection is
        ''' backed by a FIFO queue, which the expiry sweep in Get relies on.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DBUser_ForcedLogOut"


        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Is true only when exactly one cached entry has this ID, so it is false if there
                ' is no entry or if there are duplicates.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal DBUserID As Integer? = Nothing) As CacheItem

            Try

                Dim cachedItem As New CacheItem(DBUserID)
                Dim transactionInfo As String = Nothing

                '*** Remove all of the expired items
                For i As Integer = CacheItemList.Count To 1 Step -1
                    Dim item As CacheItem = Nothing
                    ' Each pass takes the item at the head of the queue and puts it back at the
                    ' tail only if it has not expired. After Count passes, every original item has
                    ' been checked once.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                '** Get the cached item
                For Each item In From ci In CacheItemList Order By ci.ExpiryDateTime Descending

                    If item.IsMaxRows AndAlso GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
                        cachedItem = item
                        Exit For
                    ElseIf Not item.IsMaxRows AndAlso GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
                        cachedItem = item
                        Exit For
                    End If

                Next

                '* if we havnt already got some data from cache then retrieve it.
                If cachedItem.MasterData Is Nothing Then

                    ' The tick count becomes the ID that CacheExists looks up.
                    cachedItem.CacheItemID = DateTime.Now.Ticks
                    cachedItem.ProcName = "usp_Permissions_GetDBUser_ForcedLogOut"
                    cachedItem.RootName = "DBUser_ForcedLogOut"
                    cachedItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ForcedLogOut)
                    cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ForcedLogOut)
                    cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ForcedLogOut)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim commandStartTicks As Long = DateTime.Now.Ticks

                    ' Each read of SQLParameters builds new SqlParameter objects, so the command
                    ' below gets its own instances, separate from the list stored here.
                    cachedItem.Parameters = cachedItem.SQLParameters

                    Try

                        ' Only shown on a database fetch, but hidden in the outer Finally on every
                        ' path.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cachedItem.QueryTimeout, .CommandText = cachedItem.ProcName}
                        cmd.Parameters.AddRange(cachedItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()

                        da.Fill(dt)
                        dt.EndLoadData()

                        ' For example, with MaxRows 500 and 620 rows returned, the item is flagged
                        ' and only the first 500 rows are kept.
                        If CInt(dt.Rows.Count) > cachedItem.MaxRows Then
                            cachedItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
                        End If

                        cachedItem.MasterData = dt

                        '***** UPDATE THE CACHE WITH THE NEW ITEM
                        CacheItemList.Add(cachedItem)

                        cachedItem.Finalise(transactionInfo, commandStartTicks)

                    Catch complex As Data.SqlClient.SqlException
                        cachedItem.Finalise(transactionInfo, commandStartTicks, Nothing, Nothing, complex)
                    Catch ex As Exception
                        cachedItem.Finalise(transactionInfo, commandStartTicks, Nothing, ex, Nothing)
                    Finally
                        If Not conn Is Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch returns here, before the max-rows handler.
                    If Not cachedItem.Success Then
                        Return cachedItem
                    End If

                End If

                If cachedItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)
                Return cachedItem

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
#End Region

    Public Class CacheExpiry

    End Class

#Region "CacheItem"
    Public Class CacheItem : Inherits ZALRONOR.Common.DAL.Framework.CacheItem


        Public Property DBUserID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim params As New List(Of SqlParameter)
                ' The single procedure argument, named DBUserID, is passed as an Int and may be
                ' Nothing.
                params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, Me.DBUserID))
                Return params
            End Get
        End Property

        ''' <summary>
        ''' A new list holding a fresh copy of the SQL parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(Me.SQLParameters)
                Return params
            End Get
        End Property

        Sub New()
            '*** Can be used to return all records from the cache
        End Sub

        Sub New(DBUserID As Integer?)

            Me.DBUserID = DBUserID
        End Sub

    End Class
#End Region

#Region "Field Constants"
    ''' <summary>
    ''' Column names expected in the MasterData table.
    ''' </summary>
    Public Module Fields

        Public DBUSERID As String = "DBUSERID"
        Public FORCEDLOGOUTDATETIME As String = "FORCEDLOGOUTDATETIME"
        Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
        Public LOGOUTNOTES As String = "LOGOUTNOTES"

    End Module
#End Region

End Namespace
