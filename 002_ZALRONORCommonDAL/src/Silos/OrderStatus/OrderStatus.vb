Namespace Silos.OrderStatus

#Region "API"
    Public Class API

#Region "Declarations"
        Private ReadOnly _appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "OrderStatus"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

        Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#Region "Get"
        ''' <summary>
        ''' Returns an unexpired cached item when one exists, otherwise loads from the database. A
        ''' failed load is returned without being cached.
        ''' </summary>
        Public Function [Get]() As CacheItem
            Dim username As String = Nothing
            Dim d As New CacheItem
            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now

            Try
                ' Get all cacheItems with expired cache and remove them from the Cache Collection.
                Dim taken As CacheItem = Nothing
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Now try and locate the first cacheItem in the Cache.
                For Each item In (From cacheEntry In CacheItemList
                                  Order By cacheEntry.ExpiryDateTime Descending)
                    d = item : Exit For
                Next

                ' Next, and if no parameter-specific cache exists, perform the database access to populate the cache then pass it back.
                If d.MasterData Is Nothing Then

                    ' Initialise the cacheItem
                    d.CacheItemID = Date.Now.Ticks                          ' Initialise the Cache Item
                    d.ProcName = "usp_GetOrderStatus"                       ' Loads the Master Data.
                    d.RootName = "OrderStatus"                        ' Initialises the resultset.
                    d.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    d.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetOrderStatus)
                    d.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetOrderStatus)
                    d.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetOrderStatus)

                    ' Initialise the connection and command
                    Dim webconn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim au As New SqlClient.SqlDataAdapter 'Our DataAdapter that actually run the SqlCommand
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds a new list on every read, so the command below gets a
                    ' different list from d.Parameters.
                    d.Parameters = d.SQLParameters
                    Try
                        ' Shown only when the database is hit, but hidden by the outer Finally on
                        ' every call, cache hits included.
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Set up the connection to the appropriate database.
                        webconn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password)

                        ' set up the parameters for the SQL command
                        cmd = New SqlClient.SqlCommand With {.Connection = webconn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = d.QueryTimeout, .CommandText = d.ProcName}
                        cmd.Parameters.AddRange(d.SQLParameters.ToArray())
                        au.SelectCommand = cmd

                        ' Fill the datatable with the resultset based on the parameters passed. 
                        ' This is the COSTLY OPERATION. The Save however, keeps a copy of the result set for this combination of sql parameters
                        ' for the next time anyone calls this procedure using the same set of parameters. 
                        dt.BeginLoadData() : au.Fill(dt) : dt.EndLoadData()

                        ' Get number of rows returned.
                        Dim rowCount As Integer = dt.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows, only the first 500 are kept
                        ' and IsMaxRows is set. With MaxRows 0, CopyToDataTable throws on the
                        ' empty result and the general Catch handles it.
                        If rowCount > d.MaxRows Then
                            d.IsMaxRows = True
                            dt = (From row As DataRow In dt.AsEnumerable Take d.MaxRows).CopyToDataTable
                        End If

                        d.MasterData = dt
                        ' Only a successful fill reaches the cache.
                        CacheItemList.Add(d)

                        d.Finalise(username, startTicks)

                    Catch ex As SqlClient.SqlException
                        d.Finalise(username, startTicks, , , ex)
                    Catch ex As Exception
                        d.Finalise(username, startTicks, , ex)
                    Finally
                        If webconn IsNot Nothing Then webconn.CloseConn()
                        webconn.Dispose() : au.Dispose()
                    End Try

                    ' A failed load returns here and skips the max-rows handler.
                    If Not d.Success Then Return d
                End If

                ' Fires on cache hits too, whenever the cached item was truncated.
                If d.IsMaxRows Then ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(d)

            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            Return d
        End Function

#End Region

    End Class
#End Region

#Region "Cache Expiry"

    Public Class CacheExpiry
    End Class

#End Region

#Region "Endpoint Modules"

    ''' <summary>
    ''' This procedure takes no parameters, so both lists are always empty.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim sqlParams As New List(Of SqlClient.SqlParameter)
                Return sqlParams
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim sqlParams As New List(Of SqlClient.SqlParameter)
                sqlParams.AddRange(SQLParameters)
                Return sqlParams
            End Get
        End Property

    End Class
#End Region

End Namespace
