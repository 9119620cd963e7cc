Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ErrorLog

''' <summary>
''' Reads and saves ErrorLog rows, caching the rows that were read
''' </summary>
Public Class API

#Region " Fields "
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Properties "

    ''' <summary>
    ''' Holds earlier Get results; CacheExpiry.ExpireSaveRelatedCache empties it after every Save.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ErrorLog"

#End Region

#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Public Methods "
    ''' <summary>
    '''  Returns ErrorLog row/s based on the parameter values
    ''' </summary>
    ''' <param name="DateFrom">To fetch ErorLog date range</param>
    ''' <param name="DateTo">To fetch ErorLog date range</param>
    ''' <param name="DBSearchText">Free format text input</param>
    ''' <param name="ErrorLogID">Primary Key</param>
    ''' <param name="ErrorNo">To fech based on error type</param>
    ''' <param name="ErrorTypeID">To fetch based on the type of errors i.e.SystemError/CustomerSupport</param>
    ''' <param name="IsError">To fetch based on the IsError flag</param>
    ''' <param name="MajorVersion">ZALRONOR MajorVersion value to filter</param>
    ''' <param name="MinorVersion">ZALRONOR MinorVersion value to filter</param>
    ''' <param name="UserName">Can search by the user name</param>
    ''' <param name="WebUserName">Can search by the web user name</param>
    ''' <returns>CacheItem holding the filtered ErrorLog rows</returns>
    ''' <remarks>
    ''' Calls: 
    '''    1. usp_System_GetErrorLog
    ''' </remarks>
    Public Function [Get](Optional DateFrom As Date? = Nothing,
                          Optional DateTo As Date? = Nothing,
                          Optional DBSearchText As String = Nothing,
                          Optional ErrorLogID As Integer? = Nothing,
                          Optional ErrorNo As Integer? = Nothing,
                          Optional ErrorTypeID As Integer? = Nothing,
                          Optional IsError As Boolean = Nothing,
                          Optional MajorVersion As Integer? = Nothing,
                          Optional MinorVersion As Integer? = Nothing,
                          Optional UserName As String = Nothing,
                          Optional WebUserName As String = Nothing) As CacheItem

        ' Built from the arguments before the cache search; if no entry matches, this item is
        ' loaded from the database and then cached.
        Dim cacheItem = New CacheItem(DateFrom, DateTo, DBSearchText, ErrorLogID, ErrorNo, ErrorTypeID, IsError, MajorVersion, MinorVersion, UserName, WebUserName)

        Dim callingCacheItemID As String = Nothing

        Try

            '******** DECLARE ANY LOCAL VARIABLES *********

            Dim itemToRemove As CacheItem
            Dim listItem As CacheItem

            '*********************************************

            'Remove all items from the list that have expired
            For itemCount As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(itemToRemove) AndAlso itemToRemove.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemToRemove)
            Next

            'find the first match in the list
            For Each listItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)

                ' A truncated result lacks the rows beyond MaxRows, so filtering it further could
                ' miss matches; it is reused only when every argument is identical.
                If listItem.IsMaxRows Then

                    If listItem.DateFrom.ExactMatch(DateFrom) _
                        AndAlso listItem.DateTo.ExactMatch(DateTo) _
                        AndAlso listItem.DBSearchText.ExactMatch(DBSearchText) _
                        AndAlso listItem.ErrorLogID.ExactMatch(ErrorLogID) _
                        AndAlso listItem.ErrorNo.ExactMatch(ErrorNo) _
                        AndAlso listItem.ErrorTypeID.ExactMatch(ErrorTypeID) _
                        AndAlso listItem.IsError.ExactMatch(IsError) _
                        AndAlso listItem.MajorVersion.ExactMatch(MajorVersion) _
                        AndAlso listItem.MinorVersion.ExactMatch(MinorVersion) _
                        AndAlso listItem.UserName.ExactMatch(UserName) _
                        AndAlso listItem.WebUserName.ExactMatch(WebUserName) Then

                        ' Taking the cached item brings its MasterData along, which skips the
                        ' database load below.
                        cacheItem = listItem

                        Exit For

                    End If

                Else

                    ' An untruncated entry can serve a narrower request because ApplyLinq
                    ' refilters it on return. Dates and search text are not reapplied there, so
                    ' they must match exactly.
                    If listItem.DateFrom.ExactMatch(DateFrom) = False Then Continue For
                    If listItem.DateTo.ExactMatch(DateTo) = False Then Continue For
                    ' VB string comparison treats Nothing and "" as equal here.
                    If listItem.DBSearchText <> DBSearchText Then Continue For
                    ' An entry cached without this filter holds rows for every value and serves
                    ' any request; one cached with a value serves only that value. Example: cached
                    ' ErrorNo Nothing serves ErrorNo 50, but cached ErrorNo 50 does not serve
                    ' ErrorNo Nothing.
                    If listItem.ErrorLogID.HasValue AndAlso listItem.ErrorLogID.ExactMatch(ErrorLogID) = False Then Continue For
                    If listItem.ErrorNo.HasValue AndAlso listItem.ErrorNo.ExactMatch(ErrorNo) = False Then Continue For
                    If listItem.ErrorTypeID.HasValue AndAlso listItem.ErrorTypeID.ExactMatch(ErrorTypeID) = False Then Continue For
                    ' IsError is not nullable, so Nothing arrives as False; a False entry serves
                    ' both False and True requests, a True entry only True.
                    If listItem.IsError AndAlso listItem.IsError <> IsError Then Continue For
                    If listItem.MajorVersion.HasValue AndAlso listItem.MajorVersion.ExactMatch(MajorVersion) = False Then Continue For
                    If listItem.MinorVersion.HasValue AndAlso listItem.MinorVersion.ExactMatch(MinorVersion) = False Then Continue For
                    If listItem.UserName IsNot Nothing AndAlso listItem.UserName.ExactMatch(UserName) = False Then Continue For
                    If listItem.WebUserName IsNot Nothing AndAlso listItem.WebUserName.ExactMatch(WebUserName) = False Then Continue For

                    cacheItem = listItem

                    Exit For

                End If

            Next

            'Return a value to the cache if one was not found
            If cacheItem.MasterData Is Nothing Then

                '******** ASSIGN ANY STATIC VALUES IN THE CACHEITEM HERE *********
                '******** NB - do not assign any values that are dynamically assigned
                '********     before calling the Finalise method               *********

                cacheItem.CacheItemID = Date.Now.Ticks 'Used in order to aid tracking in the performance log

                cacheItem.ProcName = "usp_System_GetErrorLog"
                cacheItem.RootName = "ErrorLog"
                cacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

                ' Get uses the System keys for timeout, expiry and row limit; Save uses its own
                ' SystemSave timeout.
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetErrorLog)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetErrorLog)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetErrorLog)

                '****************************************************************

                Dim cnSql As New Connection
                Dim cmdSql As SqlCommand
                Dim daSql As New SqlDataAdapter
                Dim dt As New DataTable
                Dim nProcessStartTime As Long

                ' Taken before the connection opens, so the time given to Finalise includes
                ' connecting; ticks are 100 ns, so 10,000,000 ticks is one second.
                nProcessStartTime = Date.Now.Ticks

                'add the parameters to a list that we can pass to the optional performance logging subroutine
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    'Open Connection
                    cnSql.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Setup the command
                    cmdSql = New SqlCommand With {
                                    .Connection = cnSql.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = cacheItem.QueryTimeout,
                                    .CommandText = cacheItem.ProcName
                                }

                    cmdSql.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    'populate dataAdapter
                    daSql.SelectCommand = cmdSql

                    'Fill the data table
                    dt.BeginLoadData()
                    daSql.Fill(dt)
                    dt.EndLoadData()

                    'Assign the returned datatable to the CacheItem.MasterData
                    Dim numberOfRows As Integer = dt.Rows.Count

                    ' If MaxRows is Nothing the comparison yields Nothing and no truncation
                    ' happens. Example: MaxRows 500 with 620 rows keeps the first 500 and sets
                    ' IsMaxRows.
                    If numberOfRows > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        ' With MaxRows 0 and any rows, Take yields nothing and CopyToDataTable
                        ' throws, ending in the general Exception handler.
                        dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    ' MasterData is set before the item enters the list, so a cached entry always
                    ' carries data and is never reloaded.
                    cacheItem.MasterData = dt

                    'Add the cacheItem to the list of itemsToCache

                    CacheItemList.Add(cacheItem)

                    'set the success & master table flag so that the client knows whether the DAL method worked
                    cacheItem.Finalise(callingCacheItemID, nProcessStartTime)

                Catch SQLex As SqlException
                    cacheItem.Finalise(callingCacheItemID, nProcessStartTime, , , SQLex)

                Catch ex As Exception
                    cacheItem.Finalise(callingCacheItemID, nProcessStartTime, , ex)

                Finally
                    If cnSql IsNot Nothing Then cnSql.CloseConn()
                    cnSql.Dispose()
                    daSql.Dispose()
                End Try

                'If the database call failed, return and show the calling user an error message
                If cacheItem.Success = False Then Return cacheItem

            End If

            ' Raised for cached and fresh results alike, so callers are told each time they
            ' receive a truncated table.
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            'Regardless of whether the MasterData was retrieved from the Cache or the DB, return the filtered table
            Return cacheItem.ApplyLinq(ErrorLogID, ErrorNo, ErrorTypeID, IsError, MajorVersion, MinorVersion, UserName, WebUserName)

        Finally
            ' Runs on every exit, including cache hits that never showed the hourglass, so
            ' HideDALHourGlass must accept an unmatched call.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Invokes usp_System_SaveErrorLog 
    ''' </summary>
    ''' <param name="ErrorLogID">Primary Key</param>
    ''' <param name="ErrorNo">Runtime erroNo which has to track</param>
    ''' <param name="ErrorText">ErrorMsg from the ErrorObject</param>
    ''' <param name="ErrorTypeID">SystemError/CustomError</param>
    ''' <param name="EventName">Method Name where Exception occured</param>
    ''' <param name="ExecutionTime">Execution time of the failed Method</param>
    ''' <param name="ParameterText">Assocaited Parameters of the Failed method i.e. SupportDatabaseID</param>
    ''' <param name="WebUserName">Logged in WebUserName</param>
    ''' <returns>ProcResult holding the saved ErrorLogID</returns>
    ''' <remarks>
    ''' Calls: 
    '''   1. usp_System_SaveErrorLog
    ''' 
    ''' Operation Type:          Write
    ''' Tables: 
    '''    1. ErrorLog
    ''' </remarks>
    Public Function Save(ErrorLogID As Integer?,
                         ErrorNo As Integer?,
                         ErrorText As String,
                         ErrorTypeID As Integer?,
                         EventName As String,
                         ExecutionTime As Integer?,
                         ParameterText As String,
                         WebUserName As String) As ProcResult
        ' Errors while building parameters are not caught here; they propagate after the hourglass
        ' is hidden.
        Try

            Dim listOfParams As New List(Of SqlParameter)
            Dim callingCacheItemID As String = Nothing

            ' InputOutput so the procedure can hand back the saved row's ID, which is read after
            ' execution.
            listOfParams.Add(ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.InputOutput, ErrorLogID))
            listOfParams.Add(ParameterHelper.CreateParameter("ErrorNo", SqlDbType.Int, ParameterDirection.Input, ErrorNo))
            listOfParams.Add(ParameterHelper.CreateParameter("ErrorText", SqlDbType.VarChar, ParameterDirection.Input, ErrorText))
            listOfParams.Add(ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, ErrorTypeID))
            listOfParams.Add(ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, EventName))
            listOfParams.Add(ParameterHelper.CreateParameter("ExecutionTime", SqlDbType.Int, ParameterDirection.Input, ExecutionTime))
            listOfParams.Add(ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, ParameterText))
            listOfParams.Add(ParameterHelper.CreateParameter("WebUserName", SqlDbType.VarChar, ParameterDirection.Input, WebUserName))

            Dim p As New ProcResult With {.ProcName = "usp_System_SaveErrorLog", .RootName = "ErrorLog", .Parameters = listOfParams, .ProcType = Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim command As SqlCommand
            Dim nProcessStartTime As Long = Date.Now.Ticks

            Try

                'Open Connection
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                'Setup the command
                command = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveErrorLog),
                    .CommandText = p.ProcName
                }

                command.Parameters.AddRange(listOfParams.ToArray)

                'Execute the query
                command.ExecuteNonQuery()

                ' The lookup needs CreateParameter to have named the parameter "@ErrorLogID". A
                ' DBNull would fail the cast below, so it becomes a clearer exception handled by
                ' the general catch.
                If command.Parameters("@ErrorLogID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ErrorLogID")
                ' DirectCast needs the boxed value to be an Int32, which a SqlDbType.Int output
                ' provides.
                p.ReturnValue = DirectCast(command.Parameters("@ErrorLogID").Value, Integer?)

                'set the success flag so that the client knows whether the DAL method worked
                p.Finalise(callingCacheItemID, nProcessStartTime)

            Catch SQLex As SqlException
                p.Finalise(callingCacheItemID, nProcessStartTime, , , SQLex)
            Catch ex As Exception
                p.Finalise(callingCacheItemID, nProcessStartTime, , ex)
            Finally
                ' In Finally, so cached reads are dropped even when the save fails.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return p
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ''' <summary>
    ''' It will check if any ErrorLogCache exists with that particular ID
    ''' </summary>
    ''' <param name="id">Cache Item ID for same database ErrorLogID</param>
    ''' <returns>Boolean value</returns>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only for exactly one match; IDs come from Date.Now.Ticks, so two loads in the
            ' same tick give a count of 2 and False.
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

End Class

End Namespace
