' Reads the deployment configuration from a parameterless stored procedure and keeps the result in
' memory for each API instance. Fields holds column-name strings for that result, and CacheItem
' supplies the empty parameter list the procedure needs. API holds the connection credentials and
' a BlockingCollection of cached items. Get first drops expired items, then reuses the item that
' expires latest if it holds data; otherwise it runs the procedure, trims the rows to MaxRows,
' stores the item and returns it. Callbacks on RENNONOR show and hide an hourglass around the
' database work.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Constants.Extensions
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace Silos.Config_Deployment
    Public Module Fields
        ''' <summary>
        ''' Each value equals the field's own name, so it can be used as a column key into the
        ''' returned table.
        ''' </summary>
        Public DATABASEID As String = "DATABASEID"
        Public DEPLOYMENTDATETIME As String = "DEPLOYMENTDATETIME"
        Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
        Public ISWEBCACHEEXPIRY As String = "ISWEBCACHEEXPIRY"
        Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"
    End Module
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' A new empty list is built on every read because the procedure takes no inputs.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property
        ''' <summary>
        ''' Copies SQLParameters into a separate list so callers can add to it without changing the
        ''' source; here the copy always starts empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim linqParameterList = New List(Of SqlParameter)
                linqParameterList.AddRange(SQLParameters)
                Return linqParameterList
            End Get
        End Property
    End Class
    Public Class CacheExpiry

    End Class
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_Deployment"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; no match and duplicate matches both
        ''' give False. As the default property it is used as api(id).
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem
            Dim result As CacheItem
            Dim cacheResult = New CacheItem
            Dim lastSQLStatement As String = Nothing
            Try
                ' Rotates the collection once: each of the items counted at the start is taken out
                ' and put back only if its expiry is still in the future. Example: three items,
                ' one of them expired, leaves two in the list.
                Dim itemCount = CacheItemList.Count
                For n = 1 To itemCount
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then
                        CacheItemList.Add(item)
                    End If
                Next
                ' Picks the item with the latest ExpiryDateTime. If the list is empty, cacheResult
                ' stays the new CacheItem created above.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    cacheResult = item
                    Exit For
                Next
                ' No data on the chosen item means a database read. The item is first given the
                ' procedure name and the timeout, expiry and row limits looked up from the data
                ' layer.
                If cacheResult.MasterData Is Nothing Then
                    ' Current-time ticks serve as the cache ID, so items created at different
                    ' moments get different IDs that CacheExists can look up.
                    cacheResult.CacheItemID = Date.Now.Ticks
                    cacheResult.ProcName = "usp_System_GetConfig_Deployment"
                    cacheResult.RootName = "Config_Deployment"
                    cacheResult.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig_Deployment)
                    cacheResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig_Deployment)
                    cacheResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig_Deployment)
                    Dim dbConn As New Connection
                    Dim sqlComm As SqlCommand
                    Dim SQLda As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim SQLStart As Long = Date.Now.Ticks
                    cacheResult.Parameters = cacheResult.SQLParameters
                    Try
                        If RENNONOR.ShowDALHourGlass IsNot Nothing Then
                            RENNONOR.ShowDALHourGlass.Invoke()
                        End If
                        dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        sqlComm = New SqlCommand
                        With sqlComm
                            .Connection = dbConn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = cacheResult.QueryTimeout
                            .CommandText = cacheResult.ProcName
                            .Parameters.AddRange(cacheResult.SQLParameters.ToArray)
                        End With
                        SQLda.SelectCommand = sqlComm
                        dt.BeginLoadData()
                        SQLda.Fill(dt)
                        dt.EndLoadData()
                        Dim rowCount = dt.Rows.Count
                        ' Example: 150 rows with MaxRows 100 sets IsMaxRows and keeps only the
                        ' first 100 rows in the table that is cached and returned.
                        If rowCount > cacheResult.MaxRows Then
                            cacheResult.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(cacheResult.MaxRows).CopyToDataTable()
                        End If
                        cacheResult.MasterData = dt
                        ' The item is stored only after a successful fill. A failed read is
                        ' returned but never cached, so the next Get tries the database again.
                        CacheItemList.Add(cacheResult)
                        cacheResult.Finalise(lastSQLStatement, SQLStart)
                    Catch ex As SqlException
                        cacheResult.Finalise(lastSQLStatement, SQLStart, Nothing, Nothing, ex)
                    Catch ex As Exception
                        cacheResult.Finalise(lastSQLStatement, SQLStart, Nothing, ex)
                    Finally
                        dbConn.CloseConn()
                        dbConn.Dispose()
                        SQLda.Dispose()
                    End Try
                    ' On failure the item is returned at once and the max-rows handler is skipped;
                    ' the outer Finally still hides the hourglass.
                    If cacheResult.Success = False Then
                        result = cacheResult
                        Return result
                    End If
                End If
                If cacheResult.IsMaxRows Then
                    ' Also fires on cache hits, because IsMaxRows stays set on the stored item.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)
                End If
                result = cacheResult
            Finally
                ' Runs on every exit, including cache hits where the show callback was never
                ' invoked.
                If RENNONOR.HideDALHourGlass IsNot Nothing Then
                    RENNONOR.HideDALHourGlass.Invoke()
                End If
            End Try
            Return result
        End Function

    End Class
End Namespace
