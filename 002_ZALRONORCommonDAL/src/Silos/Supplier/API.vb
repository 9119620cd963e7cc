#Region " Imports "

Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Imports System.Collections.Concurrent


#End Region

Namespace Silos.Supplier

    ''' <summary>
    ''' Each call opens and closes its own connection. Reads go through CacheItemList, which lives
    ''' as long as this instance, and expired entries are removed on the next Get.
    ''' </summary>
    Public Class API


        ' Static Connection String Information
        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Public Methods"

        'These methods are used by the Silo clients to access methods that are shared for Silo clients that will be consumed in different apps and assemblies

        'Local Cache
        '-----------
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Supplier"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is True only when exactly one entry has this ID, so a missing ID and a
                ' duplicated ID both give False. The ID is the tick value set when the entry is
                ' fetched, not a SupplierID.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' This function can be used to construct the instance of the API Class. 
        ''' <para>AppDbCredentials</para>
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(appDbCredentials As AppDBCredentials)

            ' These credentials are used for every connection this instance opens.
            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' This function can be used to retrieve information from the Supplier.
        ''' <para>SupplierID: Supplier ID.</para>
        ''' <para>Returns a CacheItem Object that Contains ...</para>
        ''' <para>MasterData, [DataTable]: IsActive, [Bit (Boolean)*]; MainAddressID, [Int (Integer)]; MainFax, [VarChar (String)]; MainPhone, [VarChar (String)]; Notes, [VarChar (String)]; SageAccountRef, [VarChar (String)]; SupplierID, [Int (Integer)*]; SupplierName, [VarChar (String)]; SupplierTypeID, [Int (Integer)]; VATNo, [VarChar (String)]</para>
        ''' </summary>
        ''' <remarks></remarks>
        Public Function [Get](Optional ByVal SupplierID As Integer? = Nothing) As CacheItem

            'Create an empty CacheItem object
            Dim CurrentCacheItem As New CacheItem(SupplierID)
            Dim MessageText As String = Nothing

            'For web apps only - used to record the time of the last database request, so the connection can be maintained (keep alive) 
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            ' This Try has no Catch and only ensures the hourglass is hidden. Hide runs on every
            ' call, including cache hits where Show was never called, so host handlers must accept
            ' an unmatched Hide.
            Try

                'Remove any Expired Cache Items from the List

                'Expired items are cleaned up manually with this code
                'NOT using validFor on cache item as the retention policy is different for different LOB SQL queries
                'there can be up to 36+ different cache policies for SQL queries on a silo entity

                For n = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Check for a matching item
                For Each item As CacheItem In (From i As CacheItem In CacheItemList Order By i.ExpiryDateTime Descending)
                    ' Both branches use the same test, so a capped item is reused just like a
                    ' complete one. The list is sorted by expiry with the latest first, so the
                    ' newest matching entry wins.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                            CurrentCacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                            CurrentCacheItem = item
                            Exit For
                        End If
                    End If
                Next item

                'Is there a data Table? (if not, we need to populate the data table and add it to the cache)
                If CurrentCacheItem.MasterData Is Nothing Then

                    ' Tick-based IDs let CacheExists find this entry later. Two fetches in the
                    ' same tick would share an ID, and CacheExists reports neither of them.
                    CurrentCacheItem.CacheItemID = Date.Now.Ticks
                    CurrentCacheItem.ProcName = "usp_GetSupplier"
                    CurrentCacheItem.RootName = "Supplier"
                    CurrentCacheItem.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    ' All three read settings come from the same key, while Save and Delete use
                    ' their own keys for the timeout.
                    CurrentCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplier)
                    CurrentCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplier)
                    CurrentCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplier)
                    Dim CurrentConnection As New Connection
                    Dim CurrentSqlCommand As SqlCommand
                    Dim CurrentSqlAdapter As New SqlDataAdapter
                    Dim CurrentDataTable As New DataTable

                    ' The start time is taken before the connection opens, so the logged duration
                    ' includes connecting.
                    Dim StartTime As Long = Date.Now.Ticks()

                    'Configure Parameters (Add Silo's collection [IList(Of SqlParameter)] to Current Cache Item
                    CurrentCacheItem.Parameters = CurrentCacheItem.SQLParameters

                    ' Connection, query and trim errors are recorded on the cache item through
                    ' Finalise rather than thrown to the caller.
                    Try

                        'Send the HourGlass message (if any)
                        '-------------------------------
                        If Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Common.Helpers.RENNONOR.ShowDALHourGlass.Invoke()

                        'Connect to the DB (and get a guid for the connection)
                        CurrentConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        'Create command
                        CurrentSqlCommand = New SqlCommand With {
                            .Connection = CurrentConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CurrentCacheItem.QueryTimeout,
                            .CommandText = CurrentCacheItem.ProcName
                        }

                        'Add parameters from the method call
                        CurrentSqlCommand.Parameters.AddRange(CurrentCacheItem.SQLParameters.ToArray())
                        CurrentSqlAdapter.SelectCommand = CurrentSqlCommand

                        ' Load mode suspends notifications and constraint checks during Fill.
                        ' EndLoadData re-checks them and can throw, which lands in the general
                        ' catch.
                        CurrentDataTable.BeginLoadData()
                        CurrentSqlAdapter.Fill(CurrentDataTable)
                        CurrentDataTable.EndLoadData()

                        'Check the size of the Datatable and pare back to the Max Rows if exceeded
                        Dim datatableRows = CurrentDataTable.Rows.Count
                        ' MaxRows is nullable, so when it has no value this comparison is not True
                        ' and the table is kept whole. For example, 250 rows with MaxRows 200
                        ' keeps the first 200 and marks the item as capped. A MaxRows of 0 leaves
                        ' Take with no rows, and CopyToDataTable then throws, which the general
                        ' catch below records.
                        If datatableRows > CurrentCacheItem.MaxRows Then
                            CurrentCacheItem.IsMaxRows = True
                            CurrentDataTable = CurrentDataTable.AsEnumerable().Take(CurrentCacheItem.MaxRows.Value).CopyToDataTable()
                        End If

                        ' The item is cached only after a successful fill, so a failed read is not
                        ' kept and the next call queries again.
                        CurrentCacheItem.MasterData = CurrentDataTable
                        CacheItemList.Add(CurrentCacheItem)

                        'Do logging (if required)
                        CurrentCacheItem.Finalise(MessageText, StartTime)

                    Catch ex As SqlException

                        'Do logging (if required)
                        CurrentCacheItem.Finalise(MessageText, StartTime, Nothing, Nothing, ex)


                    Catch ex As Exception

                        'Do logging (if required)
                        CurrentCacheItem.Finalise(MessageText, StartTime, Nothing, ex, Nothing)

                    Finally
                        If CurrentConnection IsNot Nothing Then CurrentConnection.CloseConn()
                        CurrentConnection.Dispose()
                        CurrentSqlAdapter.Dispose()
                    End Try

                    ' On failure the item goes back without data and the IsMaxRows handler is
                    ' skipped. The outer Finally still hides the hourglass.
                    If Not CurrentCacheItem.Success Then Return CurrentCacheItem
                End If

                ' IsMaxRows is stored on the cached item, so the host is told about the cap on
                ' every cache hit as well as on the first fetch.
                If CurrentCacheItem.IsMaxRows Then If Common.Helpers.RENNONOR.HandleDALIsMaxRows IsNot Nothing Then Common.Helpers.RENNONOR.HandleDALIsMaxRows.Invoke(CurrentCacheItem)
                Return CurrentCacheItem

            Finally
                'Send the HourGlass message (if any)
                '-------------------------------
                If Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Common.Helpers.RENNONOR.HideDALHourGlass.Invoke()
            End Try

        End Function


        ''' <summary>
        ''' This function can be used to Save new or amend existing supplier records.
        ''' <para>IsActive: Is Active.</para> 
        ''' <para>MainAddressID: Main Address.</para> 
        ''' <para>MainFax: Main Fax.</para> 
        ''' <para>MainPhone: Main Phone.</para> 
        ''' <para>Notes: Notes.</para> 
        ''' <para>SageAccountRef: Sage Ref ID.</para> 
        ''' <para>SupplierID: Supplier.</para> 
        ''' <para>SupplierName: Supplier Name.</para> 
        ''' <para>SupplierTypeID: Supplier Type.</para> 
        ''' <para>VATNo: VAT No.</para> 
        ''' </summary>
        ''' <remarks>Returns a ProcResult object which includes a return value extracted from the output paramter: @SupplierID</remarks>
        Public Function Save(ByVal IsActive As Boolean, ByVal MainAddressID As Integer?, ByVal MainFax As String, ByVal MainPhone As String, ByVal Notes As String, ByVal SageAccountRef As String, ByVal SupplierID As Integer?, ByVal SupplierName As String, ByVal SupplierTypeID As Integer?, ByVal VATNo As String) As ProcResult

            'Create a variable to store the command's parameters
            Dim InputParameters As New List(Of SqlParameter)

            'Create a Message Text variable that can be populated if not running the optimised stored procedures
            Dim MessageText As String = Nothing

            'For web apps only - used to record the time of the last database request, so the connection can be maintained (keep alive) 
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            ' Exceptions while building parameters happen outside the inner Try, so they reach the
            ' caller uncaught. This Finally still hides the hourglass.
            Try
                'Configure parameters
                InputParameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                InputParameters.Add(ParameterHelper.CreateParameter("MainAddressID", SqlDbType.Int, ParameterDirection.Input, MainAddressID))
                InputParameters.Add(ParameterHelper.CreateParameter("MainFax", SqlDbType.VarChar, ParameterDirection.Input, MainFax))
                InputParameters.Add(ParameterHelper.CreateParameter("MainPhone", SqlDbType.VarChar, ParameterDirection.Input, MainPhone))
                InputParameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                InputParameters.Add(ParameterHelper.CreateParameter("SageAccountRef", SqlDbType.VarChar, ParameterDirection.Input, SageAccountRef))
                ' This is the only two-way parameter. The procedure writes the saved supplier's ID
                ' back into it.
                InputParameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierID))
                InputParameters.Add(ParameterHelper.CreateParameter("SupplierName", SqlDbType.VarChar, ParameterDirection.Input, SupplierName))
                InputParameters.Add(ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.Input, SupplierTypeID))
                InputParameters.Add(ParameterHelper.CreateParameter("VATNo", SqlDbType.VarChar, ParameterDirection.Input, VATNo))

                'Instantiate result object (and add settable properties
                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveSupplier",
                    .RootName = "Supplier",
                    .Parameters = InputParameters,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

                'Send the HourGlass message (if any)
                '-------------------------------
                If Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Common.Helpers.RENNONOR.ShowDALHourGlass.Invoke()

                'Connect to the DB (and get a guid for the connection)
                Dim Conn As New Connection
                Dim CurrentSqlCommand As SqlCommand

                ' Ticks are 100-nanosecond units; Finalise uses this value to time the call
                ' against PerformanceLogThreshold.
                Dim StartTime As Long = Date.Now.Ticks()

                Try

                    ' Opening inside the inner Try means connection failures are logged on the
                    ' result rather than thrown.
                    Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Create command
                    CurrentSqlCommand = New SqlCommand With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplier),
                        .CommandText = result.ProcName
                    }

                    'Add parameters from the method call (ToArray() does the trick!)
                    CurrentSqlCommand.Parameters.AddRange(InputParameters.ToArray())

                    ' No rows are read back; the only output used is the SupplierID parameter.
                    CurrentSqlCommand.ExecuteNonQuery()

                    'Populate the ReturnValue
                    With CurrentSqlCommand
                        ' A missing output ID is turned into an exception, so the general catch
                        ' marks the result as failed instead of returning success with no ID.
                        If .Parameters("@SupplierID").Value Is DBNull.Value Then
                            Throw (New Exception("No value was returned for SupplierID"))
                        Else
                            ' The lookup uses the @-prefixed name, so it depends on the name
                            ' CreateParameter gives the parameter.
                            result.ReturnValue = CType(.Parameters("@SupplierID").Value, Integer?)
                        End If
                    End With

                    'Do logging (if required)
                    result.Finalise(MessageText, StartTime)

                Catch ex As SqlException

                    'Do logging (if required)
                    result.Finalise(MessageText, StartTime, Nothing, Nothing, ex)

                Catch ex As Exception

                    'Do logging (if required)
                    result.Finalise(MessageText, StartTime, Nothing, ex, Nothing)

                Finally

                    'Expire the cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Disconnect from the DB and Dispose of the current connection
                    '------------------------------------------------------------
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    ' Related cache entries are expired in the Finally block above, so this
                    ' happens even when the save failed.
                    Conn.Dispose()
                End Try

                'Return result
                '-------------
                Return result

            Finally

                'Send the Hide HourGlass message (if any)
                '----------------------------------------
                If Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Common.Helpers.RENNONOR.HideDALHourGlass.Invoke()

            End Try

        End Function


        ''' <summary>
        ''' This function can be used to Delete existing supplier records.
        ''' <para>SupplierID: Supplier.</para> 
        ''' </summary>
        ''' <remarks>Returns a ProcResult object</remarks>
        Public Function Delete(ByVal SupplierID As Integer?) As ProcResult

            'Create a variable to store the command's parameters
            Dim InputParameters As New List(Of SqlParameter)

            'Create a Message Text variable that can be populated if not running the optimised stored procedures
            Dim MessageText As String = Nothing

            'For web apps only - used to record the time of the last database request, so the connection can be maintained (keep alive) 
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            ' Exceptions while building parameters reach the caller uncaught. The Finally below
            ' still hides the hourglass.
            Try
                'Configure parameters
                InputParameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

                'Instantiate the Result object and add settable properties
                Dim result As New ProcResult With {
                    .ProcName = "usp_DeleteSupplier",
                    .RootName = "Supplier",
                    .Parameters = InputParameters,
                    .ProcType = Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                }

                'Send the HourGlass message (if any)
                '-------------------------------
                If Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Common.Helpers.RENNONOR.ShowDALHourGlass.Invoke()

                'Connect to the DB (and get a guid for the connection)
                Dim Conn As New Connection
                Dim CurrentSqlCommand As SqlCommand

                ' Timing starts before the connection opens, so the logged duration includes
                ' connecting.
                Dim StartTime As Long = Date.Now.Ticks()

                Try

                    ' Opening inside the inner Try means connection failures are recorded on the
                    ' result rather than thrown.
                    Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Create command
                    CurrentSqlCommand = New SqlCommand With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplier),
                        .CommandText = result.ProcName
                    }

                    'Add parameters from the method call (ToArray() does the trick!)
                    CurrentSqlCommand.Parameters.AddRange(InputParameters.ToArray())

                    ' Success here means only that no exception was raised. The affected row count
                    ' is not checked.
                    CurrentSqlCommand.ExecuteNonQuery()

                    'Do logging (if required)
                    result.Finalise(MessageText, StartTime)

                Catch ex As SqlException

                    'Do logging (if required)
                    result.Finalise(MessageText, StartTime, Nothing, Nothing, ex)

                Catch ex As Exception

                    'Do logging (if required)
                    result.Finalise(MessageText, StartTime, Nothing, ex, Nothing)

                Finally

                    'Expire the cache
                    CacheExpiry.ExpireDeleteRelatedCache()

                    'Disconnect from the DB and Dispose of the current connection
                    '------------------------------------------------------------
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    ' Related cache entries are expired in the Finally block above, even when the
                    ' delete failed.
                    Conn.Dispose()
                End Try

                'Return Result
                '-------------
                Return result

            Finally

                'Send the Hide HourGlass message (if any)
                '----------------------------------------
                If Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Common.Helpers.RENNONOR.HideDALHourGlass.Invoke()

            End Try

        End Function


#End Region

    End Class

End Namespace
