' Reads the production list types through a stored procedure and keeps the loaded table in an
' in-memory cache. Get first removes expired entries and then returns the surviving entry with the
' latest expiry. Only when none remain does it connect with the constructor's credentials, fill a
' DataTable with no parameters, cap it at MaxRows and cache it. Outcome, timing and errors are
' recorded through Finalise, and the RENNONOR hourglass and max-rows callbacks are raised around
' the work.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Linq

Namespace Silos.ProductionListType
    Public Class API
#Region "Implementation Specifics"

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every Get on this instance; because Get takes no filter, any surviving entry
        ''' can serve any call.
        ''' </summary>
        Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "ProductionListType"

        ''' <summary>
        ''' True only when exactly one cached item has this ID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Function [Get]() As CacheItem
            Dim result As New CacheItem
            Dim ProcessedOK As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Expire cache
                For n = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' An item is put back only if it was taken and has not expired; a failed take
                    ' moves on to the next pass instead of ending the loop.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Takes the first item in descending expiry order, the freshest one, and stops.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    result = item
                    Exit For
                Next

                If result.MasterData Is Nothing Then
                    ' The load time in ticks becomes the ID that CacheExists checks.
                    result.CacheItemID = Date.Now.Ticks
                    result.ProcName = "usp_GetProductionListType"
                    result.RootName = "ProductionListType"
                    result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductionListType)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductionListType)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductionListType)

                    Dim conn As New Connection
                    Dim dba As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTime As Long = Date.Now.Ticks
                    result.Parameters = result.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        Dim cmd As New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }

                        ' SQLParameters is empty here, so the procedure is called with no
                        ' parameters.
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        dba.SelectCommand = cmd
                        dt.BeginLoadData()
                        dba.Fill(dt)
                        dt.EndLoadData()

                        Dim rows As Integer = dt.Rows.Count
                        ' For example, with MaxRows 200 and 230 rows, the first 200 rows are kept
                        ' and IsMaxRows is set.
                        If rows > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = dt

                        ' Added only after a successful fill; errors skip this line and are
                        ' recorded by the catches below.
                        CacheItemList.Add(result)

                        result.Finalise(ProcessedOK, startTime, Nothing, Nothing, Nothing)
                    Catch ex As SqlException
                        result.Finalise(ProcessedOK, startTime, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(ProcessedOK, startTime, Nothing, ex, Nothing)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        dba.Dispose()
                    End Try
                    ' Failed loads return here, before the max-rows callback.
                    If result.Success = False Then Return result
                End If

                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                Return result

            Finally
                ' Hides the hourglass on every exit, cache hits included.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
