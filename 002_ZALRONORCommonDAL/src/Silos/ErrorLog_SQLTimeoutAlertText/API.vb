' Serves the ErrorLog_SQLTimeoutAlertText result set from an in-process cache, and queries the
' database only when no unexpired entry is held. Get removes expired entries and returns the one
' that expires last. If none is left, it runs the stored procedure with the constructor's
' credentials, caps the rows at MaxRows and caches the new entry. CacheItemList is the state
' shared between calls.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers

Namespace Silos.ErrorLog_SQLTimeoutAlertText

Public Class API

    ''' <summary>
    ''' Namespace/Folder level variable to store the CacheItemList
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' If the cache exists in the processes cache, return True
    ''' </summary>
    ''' <param name="id">Current cacheitemid</param>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this id, so both no match and a
            ' duplicate id give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "ErrorLog_SQLTimeoutAlertText"

        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
        Dim masterItem As CacheItem = New CacheItem()

        masterItem.ProcName = "usp_System_GetErrorLog_SQLTimeoutAlertText"
        masterItem.RootName = "ErrorLog_SQLTimeoutAlertText"
        masterItem.RootDisplayName = "ErrorLog_SQLTimeoutAlertText"
        Dim ErrorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' The count is read once when the loop starts, so each entry held at that point is
            ' taken once and re-added only if it has not expired.
            For n = 1 To CacheItemList.Count
                Dim e As CacheItem = Nothing
                If CacheItemList.TryTake(e) AndAlso e.ExpiryDateTime > Date.Now Then CacheItemList.Add(e)
            Next

            ' Takes the entry that expires last. With an empty list, masterItem stays the fresh
            ' item, whose MasterData is Nothing, and that forces the database load below.
            For Each e In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                masterItem = e
                Exit For
            Next

            If masterItem.MasterData Is Nothing Then
                ' The tick count gives a new id for each load, and the timeout, expiry and row cap
                ' all come from settings under the same key.
                masterItem.CacheItemID = Date.Now.Ticks
                masterItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(21482)
                masterItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(21482)
                masterItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(21482)

                Dim bwConnection As New Connection
                Dim webCmd As SqlCommand
                Dim webDA As New SqlDataAdapter
                Dim dt As New DataTable

                Dim sTickCountStart As Long
                sTickCountStart = Date.Now.Ticks

                masterItem.Parameters = masterItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not bwConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(bwConnection.ConnectionError)
                    End If

                    webCmd = New SqlCommand With {.Connection = bwConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = masterItem.QueryTimeout, .CommandText = masterItem.ProcName}
                    ' SQLParameters builds a new empty list on every read, so the procedure runs
                    ' with no parameters.
                    webCmd.Parameters.AddRange(masterItem.SQLParameters.ToArray)
                    webDA.SelectCommand = webCmd
                    dt.BeginLoadData()
                    webDA.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count

                    ' For example, with MaxRows 500 and 620 returned rows, IsMaxRows is set and
                    ' the first 500 rows are kept. A MaxRows of Nothing makes the comparison not
                    ' true, so nothing is cut.
                    If rowCount > masterItem.MaxRows Then
                        masterItem.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(masterItem.MaxRows.Value).CopyToDataTable()
                    End If

                    masterItem.MasterData = dt
                    ' Only an entry that reaches this point with its data filled joins the cache,
                    ' so a failed load leaves the list unchanged.
                    CacheItemList.Add(masterItem)

                    masterItem.Finalise(ErrorMessage, sTickCountStart)
                Catch sqlException As SqlException
                    masterItem.Finalise(ErrorMessage, sTickCountStart, sqlException:=sqlException)
                Catch ex As Exception
                    masterItem.Finalise(ErrorMessage, sTickCountStart, exception:=ex)
                Finally
                    If bwConnection IsNot Nothing Then
                        bwConnection.CloseConn()
                    End If
                    bwConnection.Dispose()
                    webDA.Dispose()
                End Try

                ' A failed load returns at once and skips the max-rows handler, while the outer
                ' Finally still hides the hourglass.
                If Not masterItem.Success Then
                    Return masterItem
                End If
            End If

            If masterItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(masterItem)
            End If

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
        Return masterItem
    End Function
End Class

End Namespace
