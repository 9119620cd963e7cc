' Reads, saves and deletes dimension types through stored procedures, and serves reads from an
' in-memory list held by each API instance. Get drops expired entries and reuses the entry with
' the latest expiry when it already holds data. Otherwise it loads usp_GetDimensionType and trims
' the rows to the configured cap. Save and Delete each build a ProcResult describing the call, run
' their procedure with ExecuteNonQuery, record the outcome through Finalise, and then call the
' matching CacheExpiry routine whether or not the call worked. Every public method stamps
' LastActivityDateTime and hides the busy indicator in its outer Finally.
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.DimensionType


    Public Class API

#Region "Properties"

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DimensionType"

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

                        .ProcName = "usp_GetDimensionType"
                        .RootName = "DimensionType"
                        .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                        .QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDimensionType)
                        .CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDimensionType)
                        .MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDimensionType)

                        Dim SQLConn As New Framework.Connection
                        Dim cmd As SqlClient.SqlCommand
                        Dim da As New SqlClient.SqlDataAdapter
                        Dim dt As New DataTable
                        Dim startTime As Int64 = DateTime.Now.Ticks

                        ' SQLParameters builds a fresh empty list, so the procedure receives no
                        ' arguments and Parameters records that empty set.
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

        ''' <summary>
        ''' Database and runtime errors raised while the procedure runs are recorded on the returned
        ''' ProcResult through Finalise rather than thrown. On success its ReturnValue carries the
        ''' ID that came back.
        ''' </summary>
        Public Function Save( _
            ByVal DimensionTypeID As Integer?, _
            ByVal DimensionTypeName As String _
        ) As Framework.ProcResult

            Dim Params As New List(Of SqlClient.SqlParameter)
            Dim errMsg As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' InputOutput lets the procedure write an ID back into this same parameter; a
                ' Nothing ID is passed to CreateParameter as given.
                Params.Add(Helpers.ParameterHelper.CreateParameter("DimensionTypeID", SqlDbType.Int, ParameterDirection.InputOutput, DimensionTypeID))
                Params.Add(Helpers.ParameterHelper.CreateParameter("DimensionTypeName", SqlDbType.VarChar, ParameterDirection.Input, DimensionTypeName))

                'return the procresult object
                Save = New Framework.ProcResult With {
                    .ProcName = "usp_SaveDimensionType",
                    .RootName = "DimensionType",
                    .Parameters = Params,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

                ' The busy indicator is shown only after the ProcResult exists, and the outer
                ' Finally hides it again.
                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim SQLConn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTime As Int64 = DateTime.Now.Ticks

                Try
                    SQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    ' The command timeout comes from the save entry of the DBProcData settings,
                    ' not from the ProcResult.
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = SQLConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDimensionType),
                        .CommandText = Save.ProcName
                    }
                    cmd.Parameters.AddRange(Params.ToArray)
                    cmd.ExecuteNonQuery()
                    ' The lookup uses the name '@DimensionTypeID', which must match the name the
                    ' parameter was given. A DBNull result becomes an exception so that the
                    ' general Catch records it as a failure.
                    If cmd.Parameters("@DimensionTypeID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for DimensionTypeID")
                    Else
                        ' DirectCast needs the returned value to be a boxed Integer; any other
                        ' type raises InvalidCastException, which the general Catch also records.
                        Save.ReturnValue = DirectCast(cmd.Parameters("@DimensionTypeID").Value, System.Nullable(Of Integer))
                    End If

                    Save.Finalise(errMsg, startTime, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    ' SQL errors go in the last Finalise argument and other errors in the one
                    ' before it, so the two kinds stay apart.
                    Save.Finalise(errMsg, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    Save.Finalise(errMsg, startTime, Nothing, ex, Nothing)
                Finally

                    ' Runs after success and failure alike, and before the connection is closed.
                    Call CacheExpiry.ExpireSaveRelatedCache()
                    If SQLConn IsNot Nothing Then SQLConn.CloseConn()
                    SQLConn.Dispose()
                End Try

            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Same shape as Save, but the ID is input only and nothing is read back.
        ''' </summary>
        Public Function Delete( _
            ByVal DimensionTypeID As Integer? _
        ) As Framework.ProcResult

            Dim Params As New List(Of SqlClient.SqlParameter)
            Dim errMsg As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                Params.Add(Helpers.ParameterHelper.CreateParameter("DimensionTypeID", SqlDbType.Int, ParameterDirection.Input, DimensionTypeID))

                'return the procresult object
                Delete = New Framework.ProcResult With {
                    .ProcName = "usp_DeleteDimensionType",
                    .RootName = "DimensionType",
                    .Parameters = Params,
                    .ProcType = Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim SQLConn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTime As Int64 = DateTime.Now.Ticks

                Try
                    SQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = SQLConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteDimensionType),
                        .CommandText = Delete.ProcName
                    }
                    cmd.Parameters.AddRange(Params.ToArray)
                    ' Affected row counts are ignored; success means only that the procedure ran
                    ' without raising an error.
                    cmd.ExecuteNonQuery()
                    Delete.Finalise(errMsg, startTime, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    Delete.Finalise(errMsg, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    Delete.Finalise(errMsg, startTime, Nothing, ex, Nothing)
                Finally

                    ' Called in Finally, so the delete-related expiry runs even when the procedure
                    ' failed.
                    Call CacheExpiry.ExpireDeleteRelatedCache()
                    If SQLConn IsNot Nothing Then SQLConn.CloseConn()
                    SQLConn.Dispose()
                End Try

            Finally
                ' Hides the busy indicator on every exit, including an exception raised before the
                ' connection step.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region


    End Class

End Namespace
