' Reads configuration through usp_System_GetConfig and saves it through usp_System_SaveConfig. Get
' keeps one shared result: after dropping expired items, it reuses whichever cached item expires
' latest, whatever the ConfigID. It queries the database only when nothing is left and then caches
' the full, MaxRows-capped result. Every successful Get returns ApplyLinq(ConfigID) on that item
' rather than the item itself. Save sends each field as a procedure parameter and returns the
' resulting ConfigID in a ProcResult. It then calls CacheExpiry.ExpireSaveRelatedCache whether or
' not the save succeeded.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Silos.Config
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' This is an instance property, so two API objects keep separate caches.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts items with this ID; both an absent ID and a duplicated ID give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
        Optional ConfigID As Integer? = Nothing
        ) As CacheItem

        ' Built without a ConfigID and with no MasterData; it is used only when no cached item
        ' survives expiry.
        Dim cacheItem As New CacheItem
        Dim errorText As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            '### Clear down those Silo'd items that have expired ###
            For n = 1 To CacheItemList.Count
                ' Each pass takes one item, and the loop count is fixed at the start, so every
                ' item is examined once. Only items that have not yet expired are added back.
                Dim expiredCacheItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredCacheItem) AndAlso expiredCacheItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredCacheItem)
            Next

            '### Check if existing cacheItem overlaps ###
            For Each siloItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' No key is compared: the first item in descending expiry order is taken, so one
                ' cached load serves every ConfigID.
                cacheItem = siloItem
                Exit For
            Next

            If cacheItem.MasterData Is Nothing Then
                ' The current time in ticks becomes the item's ID for CacheExists lookups.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.ProcName = "usp_System_GetConfig"
                cacheItem.RootName = "Config"

                '### Logging Metrics ###
                cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig)

                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig)

                '### Make DB Call ###
                Dim sqlConnection As New Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim sqlAdapter As New SqlClient.SqlDataAdapter
                Dim sqlDataTable As New DataTable
                Dim startTime As Long = DateTime.Now.Ticks

                '### Set up SQL Parameters ### 
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    ShowDALHourGlass?.Invoke()
                    sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlCommand = New SqlClient.SqlCommand With {
                        .Connection = sqlConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    ' The item was built without ConfigID, so ConfigID narrows the result only
                    ' through ApplyLinq further down.
                    sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlAdapter.SelectCommand = sqlCommand

                    sqlDataTable.BeginLoadData()
                    sqlAdapter.Fill(sqlDataTable)
                    sqlDataTable.EndLoadData()

                    'Test for Maxrows breach
                    If sqlDataTable.Rows.Count > cacheItem.MaxRows Then
                        ' Example: with MaxRows 100 and 130 rows returned, the item is flagged and
                        ' only the first 100 rows are cached.
                        cacheItem.IsMaxRows = True
                        sqlDataTable = (From row In sqlDataTable Take cacheItem.MaxRows).CopyToDataTable
                    End If
                    cacheItem.MasterData = sqlDataTable
                    ' The item is cached only once Fill has succeeded; failed loads are not
                    ' stored.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(errorText, startTime, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    cacheItem.Finalise(errorText, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    cacheItem.Finalise(errorText, startTime, Nothing, ex, Nothing)
                Finally
                    sqlConnection?.CloseConn()
                    sqlConnection.Dispose()
                    sqlAdapter.Dispose()
                End Try

                'Exit if this Get failed
                If Not cacheItem.Success Then Return cacheItem
            End If

            'Handle MaxRows breach
            If cacheItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(cacheItem)

            ' Runs on cache hits and fresh loads alike, so the ConfigID narrowing is repeated on
            ' every successful call.
            Return cacheItem.ApplyLinq(ConfigID)

        Finally
            ' Hides the hourglass on every exit, including cache hits and early failure returns.
            HideDALHourGlass?.Invoke()
        End Try

    End Function

    Public Function Save(
        ByVal CCEmailAddress As String,
        ByVal CompanyAddressDetails As String,
        ByVal CompanyContactDetails As String,
        ByVal CompanyFooter As String,
        ByVal ConfigID As Integer?,
        ByVal CurrentDateTime As DateTime?,
        ByVal DefaultSignature As String,
        ByVal JobFooterText As String,
        ByVal QuoteFooterText As String,
        ByVal TestEmailAddress As String
        ) As Framework.ProcResult

        Dim sqlParameters As New List(Of SqlClient.SqlParameter)
        Dim errorText As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("CCEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, CCEmailAddress))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("CompanyAddressDetails", SqlDbType.VarChar, ParameterDirection.Input, CompanyAddressDetails))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("CompanyContactDetails", SqlDbType.VarChar, ParameterDirection.Input, CompanyContactDetails))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("CompanyFooter", SqlDbType.VarChar, ParameterDirection.Input, CompanyFooter))
            ' ConfigID is InputOutput: the value passed in goes to the procedure, and the
            ' procedure's value is read back after execution.
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.InputOutput, ConfigID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("CurrentDateTime", SqlDbType.DateTime, ParameterDirection.Input, CurrentDateTime))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("DefaultSignature", SqlDbType.VarChar, ParameterDirection.Input, DefaultSignature))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("JobFooterText", SqlDbType.VarChar, ParameterDirection.Input, JobFooterText))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("QuoteFooterText", SqlDbType.VarChar, ParameterDirection.Input, QuoteFooterText))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("TestEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, TestEmailAddress))

            Dim procResult As New Framework.ProcResult
            procResult.ProcName = "usp_System_SaveConfig"
            procResult.RootName = "Config"
            procResult.Parameters = sqlParameters
            procResult.ProcType = Enums.ProcType.SAVE
            procResult.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

            ' Shown before the connection opens; the outer Finally hides it however the save ends.
            ShowDALHourGlass?.Invoke()
            '### Make DB Call ###
            Dim sqlConnection As New Connection
            Dim sqlCommand As SqlClient.SqlCommand
            Dim startTime As Long = DateTime.Now.Ticks

            Try
                sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                sqlCommand = New SqlClient.SqlCommand With {
                        .Connection = sqlConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveConfig),
                        .CommandText = procResult.ProcName
                    }
                sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                sqlCommand.ExecuteNonQuery()
                ' A DBNull ConfigID is turned into an exception, which the general catch passes to
                ' Finalise as a failure.
                If sqlCommand.Parameters("@ConfigID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ConfigID")
                ' Example: if Nothing is passed for ConfigID and the procedure sets the output to
                ' 7, ReturnValue becomes 7.
                procResult.ReturnValue = sqlCommand.Parameters("@ConfigID").Value
                procResult.Finalise(errorText, startTime, Nothing, Nothing, Nothing)
            Catch ex As SqlClient.SqlException
                procResult.Finalise(errorText, startTime, Nothing, Nothing, ex)
            Catch ex As Exception
                procResult.Finalise(errorText, startTime, Nothing, ex, Nothing)
            Finally
                ' Expire any impacted caches  (so get blocks out to DB)
                CacheExpiry.ExpireSaveRelatedCache()

                ' Runs after the cache expiry call whether the save succeeded or failed.
                sqlConnection?.CloseConn()
                sqlConnection.Dispose()
            End Try

            ' Returned whatever the outcome; success or failure is whatever Finalise recorded on
            ' procResult.
            Return procResult

        Finally
            HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
