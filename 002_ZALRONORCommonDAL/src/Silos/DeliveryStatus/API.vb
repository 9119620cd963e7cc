' Loads the delivery status lookup from the usp_GetDeliveryStatus stored procedure and keeps the
' result in an in-memory list held by each API instance. Get first drops expired entries. It
' reuses the entry with the latest expiry when that entry holds data, and otherwise runs the
' procedure, trims the rows to the configured maximum and adds the new entry to the list. The
' indexer reports whether an ID is cached, and callbacks on the RENNONOR helper show and hide a
' busy indicator and receive items that hit the row cap.
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.DeliveryStatus


    Public Class API

#Region "Properties"

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DeliveryStatus"

        ''' <summary>
        ''' This is the default property, so api(id) is True only when exactly one cached entry
        ''' carries that ID; zero or several matches give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"


        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            MyBase.New()
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        Public Function [Get]() As CacheItem

            Dim correctItem As New CacheItem
            Dim errMsg As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' The bound is read once, so each entry present at the start is taken once. The
                ' default queue backing puts survivors at the back, so with three entries and one
                ' expired, two remain.
                For n = 1 To CacheItemList.Count
                    Dim tmpCacheItem As CacheItem = Nothing
                    If CacheItemList.TryTake(tmpCacheItem) AndAlso tmpCacheItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(tmpCacheItem)
                Next

                ' Only the first item in descending order is used, which is the entry expiring
                ' last; with an empty list correctItem stays the new item built above.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    correctItem = item
                    Exit For
                Next

                If correctItem.MasterData Is Nothing Then
                    With correctItem

                        ' The tick count at load time serves as the ID that CacheExists looks up.
                        .CacheItemID = DateTime.Now.Ticks

                        .ProcName = "usp_GetDeliveryStatus"
                        .RootName = "DeliveryStatus"
                        .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                        .QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryStatus)
                        .CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryStatus)
                        .MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryStatus)

                        Dim SQLConn As New Framework.Connection
                        Dim cmd As SqlClient.SqlCommand
                        Dim da As New SqlClient.SqlDataAdapter
                        Dim dt As New DataTable
                        Dim startTime As Int64 = DateTime.Now.Ticks

                        .Parameters = .SQLParameters

                        Try
                            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                            SQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                            cmd = New SqlClient.SqlCommand With {
                            .Connection = SQLConn.Conn,
                            .CommandType = Data.CommandType.StoredProcedure,
                            .CommandTimeout = correctItem.QueryTimeout,
                            .CommandText = correctItem.ProcName
                            }
                            cmd.Parameters.AddRange(.SQLParameters.ToArray)
                            da.SelectCommand = cmd
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()
                            Dim ttlRows As Integer = dt.Rows.Count
                            ' MaxRows is nullable, so with no value the comparison is not True and
                            ' nothing is trimmed; with MaxRows 500 and 620 rows, the first 500 are
                            ' kept and IsMaxRows is set.
                            If ttlRows > .MaxRows Then
                                .IsMaxRows = True
                                dt = dt.AsEnumerable.Take(.MaxRows.Value).CopyToDataTable
                            End If
                            .MasterData = dt
                            ' This is reached only when the fill succeeded, so failed loads never
                            ' enter the list.
                            CacheItemList.Add(correctItem)
                            .Finalise(errMsg, startTime, Nothing, Nothing, Nothing)
                        Catch ex As SqlClient.SqlException
                            .Finalise(errMsg, startTime, Nothing, Nothing, ex)
                        Catch ex As Exception
                            .Finalise(errMsg, startTime, Nothing, ex, Nothing)
                        Finally
                            If SQLConn IsNot Nothing Then SQLConn.CloseConn()
                            SQLConn.Dispose()
                            da.Dispose()
                        End Try

                        ' A failed load returns here and skips the row-cap callback.
                        If Not .Success Then Return correctItem

                    End With
                End If

                If correctItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(correctItem)
                Return correctItem

            Finally
                ' Runs on every path, including cache hits where the busy indicator was never
                ' shown.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region


    End Class

End Namespace
