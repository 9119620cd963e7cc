' Serves the result of the parameterless procedure usp_System_GetRemoteServer_UpdateScript through
' a per-instance cache. Get first discards items whose ExpiryDateTime has passed, then reuses the
' newest survivor. Only when none is left does it open a connection with the constructor's
' credentials, fill a DataTable, cap it at MaxRows and add the item to CacheItemList. The optional
' callbacks on RENNONOR show and hide a busy indicator and report truncated results.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.RemoteServer_UpdateScript

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "RemoteServer_UpdateScript"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries the id; two items with the same id give
                ' False, as does none.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Exceptions are caught, passed to Finalise, and the item is still returned, so callers
        ''' check Success before using MasterData.
        ''' </summary>
        Public Function [Get]() As CacheItem
            Dim currentItem As New CacheItem

            currentItem.ProcName = "usp_System_GetRemoteServer_UpdateScript"
            currentItem.RootName = "RemoteServer_UpdateScript"
            currentItem.RootDisplayName = "RemoteServer_UpdateScript"

            Dim errorCode As String = Nothing
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Expire Cache
                For n = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    ' The loop bound is read once, so each item present at the start is taken once
                    ' and put back only while still valid. With three items, one of them expired,
                    ' two are put back. If another thread empties the collection first, TryTake
                    ' returns False and that turn does nothing.
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Picks the item with the latest expiry; with no parameters there is nothing else
                ' to match on.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    currentItem = cachedItem
                    Exit For
                Next

                'retreive from SQL if not from Cache and add to Cache
                If currentItem.MasterData Is Nothing Then
                    currentItem.CacheItemID = System.DateTime.Now.Ticks
                    currentItem.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(21565)
                    currentItem.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(21565)
                    currentItem.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(21565)

                    Dim dbConn As New Framework.Connection
                    Dim dbCmd As SqlCommand
                    Dim dbAdapter As New SqlDataAdapter
                    Dim dbTable As New DataTable
                    Dim dbExecutionStart As Long = DateTime.Now.Ticks
                    currentItem.Parameters = currentItem.SQLParameters
                    Try
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying ConnectionError, so it
                        ' follows the same Finalise path as a SQL error.
                        If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dbConn.ConnectionError)

                        dbCmd = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = currentItem.QueryTimeout, .CommandText = currentItem.ProcName}
                        dbCmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)
                        dbAdapter.SelectCommand = dbCmd

                        dbTable.BeginLoadData()
                        dbAdapter.Fill(dbTable)
                        dbTable.EndLoadData()

                        Dim totalRowCount As Integer = dbTable.Rows.Count
                        ' Example: with MaxRows 1000 and 1200 rows returned, the first 1000 are
                        ' kept and IsMaxRows is set, which triggers the HandleDALIsMaxRows
                        ' callback further down.
                        If totalRowCount > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            dbTable = dbTable.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable
                        End If

                        currentItem.MasterData = dbTable
                        ' Only a successful fill reaches this line, so a failed query is never
                        ' cached and the next call tries SQL again.
                        CacheItemList.Add(currentItem)

                        currentItem.Finalise(errorCode, dbExecutionStart, Nothing, Nothing, Nothing)
                    Catch exSql As SqlException
                        currentItem.Finalise(errorCode, dbExecutionStart, Nothing, Nothing, exSql)
                    Catch ex As Exception
                        currentItem.Finalise(errorCode, dbExecutionStart, Nothing, ex, Nothing)
                    Finally
                        If dbConn IsNot Nothing Then dbConn.CloseConn()
                        dbConn.Dispose()
                        dbAdapter.Dispose()
                    End Try

                    If currentItem.Success = False Then
                        Return currentItem
                    End If
                End If

                If currentItem.IsMaxRows Then ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

                Return currentItem
            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
