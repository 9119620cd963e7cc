' Serves job product total rows from an in-memory cache of stored procedure results and loads from
' the database on a miss. Get builds a key item from its arguments, purges expired entries and
' looks for a cached item whose data can answer the request. If none is found, it runs
' usp_GetJobProduct_Total and adds the loaded CacheItem to CacheItemList. The chosen item's
' MasterData then goes through ApplyLinq, which copies out only the rows matching the requested
' flags and ProductTypeID, so a successful call returns a new CacheItem rather than the cached
' one.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.JobProduct_Total

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by every Get call on this instance. Items stay in it until their ExpiryDateTime
        ''' passes and a later Get purges them.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "JobProduct_Total"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the ID, so both no match and a
                ' duplicate ID give False. IDs come from Date.Now.Ticks at load time.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Optional arguments default to no filter: Nothing for the IDs and text, and False for the
        ''' flags.
        ''' </summary>
        Public Function [Get](Optional DBSearchText As String = Nothing, Optional ClientID As Integer? = Nothing, Optional IsCurrent As Boolean = False, Optional IsInStock As Boolean = False, Optional IsNotConsumable As Boolean = False, Optional IsOnOrder As Boolean = False, Optional IsPurchaseReq As Boolean = False, Optional JobID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing) As CacheItem
            ' Starts as a key-only item with no MasterData. If no cached item replaces it below,
            ' that missing MasterData is what triggers the database load.
            Dim results = New CacheItem(DBSearchText, ClientID, IsCurrent, IsInStock, IsNotConsumable, IsOnOrder, IsPurchaseReq, JobID, ProductTypeID)
            Dim callStack As String = Nothing

            ' Stamped on every call, including cache hits.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'remove expired cache items from the list
                Dim itemToRemove As CacheItem
                ' TryTake removes items one at a time and only unexpired ones are added back, so
                ' one pass over Count items leaves only live entries. For example, three items
                ' with one expired end as two.
                If CacheItemList.Any(Function(item) item.ExpiryDateTime <= Date.Now) Then
                    For purgeIndex = 1 To CacheItemList.Count
                        If CacheItemList.TryTake(itemToRemove) AndAlso itemToRemove.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemToRemove)
                    Next
                End If

                'look for a cache match in desc order of expiry date
                For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
                    ' An IsMaxRows item holds only the first MaxRows rows, so it cannot be assumed
                    ' to contain every row a different filter would need. Only identical arguments
                    ' may reuse it.
                    If item.IsMaxRows Then
                        'exact match only
                        If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                           GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                           GeneralHelpers.ExactMatch(item.IsCurrent, IsCurrent) AndAlso
                           GeneralHelpers.ExactMatch(item.IsInStock, IsInStock) AndAlso
                           GeneralHelpers.ExactMatch(item.IsNotConsumable, IsNotConsumable) AndAlso
                           GeneralHelpers.ExactMatch(item.IsOnOrder, IsOnOrder) AndAlso
                           GeneralHelpers.ExactMatch(item.IsPurchaseReq, IsPurchaseReq) AndAlso
                           GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso
                           GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then

                            results = item
                            Exit For
                        End If

                    Else
                        'any match will do as any extra records will be filtered in the ApplyLinq method
                        If item.DBSearchText <> DBSearchText Then Continue For
                        ' Text, ClientID and JobID go to the procedure and are not re-filtered
                        ' afterwards, so they must match exactly.
                        If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        ' A cached flag of False means the rows were fetched without that filter,
                        ' so it can serve either request value because ApplyLinq narrows the rows
                        ' later. A cached True holds only matching rows and serves only a True
                        ' request. For example, cached IsInStock False matches a True request,
                        ' while cached True is skipped for a False request.
                        If item.IsCurrent AndAlso item.IsCurrent <> IsCurrent Then Continue For
                        If item.IsInStock AndAlso item.IsInStock <> IsInStock Then Continue For
                        If item.IsNotConsumable AndAlso item.IsNotConsumable <> IsNotConsumable Then Continue For
                        If item.IsOnOrder AndAlso item.IsOnOrder <> IsOnOrder Then Continue For
                        If item.IsPurchaseReq AndAlso item.IsPurchaseReq <> IsPurchaseReq Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then Continue For
                        ' In the same way, a cached ProductTypeID of Nothing serves any requested
                        ' type, while a cached 5 serves only a request for 5.
                        If item.ProductTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For
                        results = item
                        Exit For
                    End If
                Next

                'cache item not found, so get raw data from db
                If results.MasterData Is Nothing Then
                    ' Ticks give the new entry its ID, and CacheExists relies on that ID being
                    ' unique.
                    results.CacheItemID = Date.Now.Ticks
                    results.ProcName = "usp_GetJobProduct_Total"
                    results.RootName = "JobProduct_Total"
                    results.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, expiry minutes and the row limit are looked up for this procedure
                    ' through RENNONOR.DataLayer.
                    results.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobProduct_Total)
                    results.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobProduct_Total)
                    results.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobProduct_Total)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim sqlAdapter As New SqlDataAdapter
                    Dim sourceData As New DataTable
                    Dim beginTicks As Long = Date.Now.Ticks
                    ' SQLParameters builds new parameter objects on each read, so the set stored
                    ' in Parameters and the set added to the command are separate objects. A
                    ' SqlParameter can belong to only one SqlParameterCollection.
                    results.Parameters = results.SQLParameters
                    Try
                        ' The null-conditional invoke means no handler is required. The matching
                        ' hide runs in the outer Finally on every exit, including cache hits.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = results.QueryTimeout,
                            .CommandText = results.ProcName
                        }
                        cmd.Parameters.AddRange(results.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index maintenance and constraint
                        ' checks while Fill loads the rows, and EndLoadData restores them.
                        sourceData.BeginLoadData()
                        sqlAdapter.Fill(sourceData)
                        sourceData.EndLoadData()

                        'set cache item to its max rows value and mark as IsMaxCount if the source data exceeds this value.
                        'When subsequently applying the Linq filter the amount of data entering the Linq query must not exceed this max value
                        Dim returnedRowCount = sourceData.Rows.Count
                        ' The comparison is strictly greater. With MaxRows 500, exactly 500 rows
                        ' are kept unflagged, while 750 rows are cut to the first 500 and flagged.
                        If returnedRowCount > results.MaxRows Then
                            results.IsMaxRows = True
                            sourceData = sourceData.AsEnumerable.Take(results.MaxRows).CopyToDataTable()
                        End If
                        results.MasterData = sourceData
                        ' Reached only after a successful Fill, so a failed load is never added to
                        ' the cache.
                        CacheItemList.Add(results)
                        results.Finalise(callStack, beginTicks)
                    Catch sqlex As SqlException
                        ' SqlException is caught before the general handler so Finalise receives
                        ' it in its own argument position.
                        results.Finalise(callStack, beginTicks, Nothing, Nothing, sqlex)
                    Catch ex As Exception
                        results.Finalise(callStack, beginTicks, Nothing, ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    ' After a failed load the key item is returned as is, without going through
                    ' ApplyLinq.
                    If Not results.Success Then Return results
                End If

                'if max rows logic
                If results.IsMaxRows Then
                    ' Raised for fresh loads and cache hits alike whenever the item used was
                    ' truncated.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(results)
                End If

                ' Only the flags and ProductTypeID are filtered here, because the cached item's
                ' text, ClientID and JobID already equal the request's.
                Return results.ApplyLinq(IsCurrent, IsInStock, IsNotConsumable, IsOnOrder, IsPurchaseReq, ProductTypeID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Serves as both the cache key and the loaded data: the nine properties identify the request
    ''' and MasterData holds the rows.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem 'cache items inherit so they can carry additional fields/behaviour for specialised requirements

        Public Property [DBSearchText] As String
        Public Property [ClientID] As Integer?
        Public Property [IsCurrent] As Boolean
        Public Property [IsInStock] As Boolean
        Public Property [IsNotConsumable] As Boolean
        Public Property [IsOnOrder] As Boolean
        Public Property [IsPurchaseReq] As Boolean
        Public Property [JobID] As Integer?
        Public Property [ProductTypeID] As Integer?

        'additional sql parameters required as a key for the cache, i.e.
        ' - the SQL Parameters that match the SP call parameters
        ' - the LINQ SQL parameters match the GetRaw parameters (if LINQ is not used they can be set to the same value as the rawsqlparameters)
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' Names match the procedure's arguments. All nine parameters are sent on every
                ' call, including unset ones.
                Dim theParams As New List(Of SqlParameter)
                theParams.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                theParams.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                theParams.Add(ParameterHelper.CreateParameter("IsCurrent", SqlDbType.Bit, ParameterDirection.Input, IsCurrent))
                theParams.Add(ParameterHelper.CreateParameter("IsInStock", SqlDbType.Bit, ParameterDirection.Input, IsInStock))
                theParams.Add(ParameterHelper.CreateParameter("IsNotConsumable", SqlDbType.Bit, ParameterDirection.Input, IsNotConsumable))
                theParams.Add(ParameterHelper.CreateParameter("IsOnOrder", SqlDbType.Bit, ParameterDirection.Input, IsOnOrder))
                theParams.Add(ParameterHelper.CreateParameter("IsPurchaseReq", SqlDbType.Bit, ParameterDirection.Input, IsPurchaseReq))
                theParams.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                theParams.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
                Return theParams
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim theParams As New List(Of SqlParameter)
                ' Copies the same nine entries into a new list.
                theParams.AddRange(SQLParameters)
                Return theParams
            End Get
        End Property

        Public Sub New() 'parameterless constructor for compatibility with Framework.CacheLoad during serialisation
        End Sub

        Public Sub New(DBSearchText As String, ClientID As Integer?, IsCurrent As Boolean, IsInStock As Boolean, IsNotConsumable As Boolean, IsOnOrder As Boolean, IsPurchaseReq As Boolean, JobID As Integer?, ProductTypeID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.ClientID = ClientID
            Me.IsCurrent = IsCurrent
            Me.IsInStock = IsInStock
            Me.IsNotConsumable = IsNotConsumable
            Me.IsOnOrder = IsOnOrder
            Me.IsPurchaseReq = IsPurchaseReq
            Me.JobID = JobID
            Me.ProductTypeID = ProductTypeID
        End Sub

        Public Function ApplyLinq(IsCurrent As Boolean, IsInStock As Boolean, IsNotConsumable As Boolean, IsOnOrder As Boolean, IsPurchaseReq As Boolean, ProductTypeID As Integer?) As CacheItem
            ' The constructor receives the cached flags, and the With block then overwrites them
            ' with the request's values, so the filter lambda reads the request. Text, ClientID,
            ' JobID and the cache metadata come from the cached item.
            Dim result = New CacheItem(DBSearchText, ClientID, Me.IsCurrent, Me.IsInStock, Me.IsNotConsumable, Me.IsOnOrder, Me.IsPurchaseReq, JobID, Me.ProductTypeID) With {
                .IsCurrent = IsCurrent,
                .IsInStock = IsInStock,
                .IsNotConsumable = IsNotConsumable,
                .IsOnOrder = IsOnOrder,
                .IsPurchaseReq = IsPurchaseReq,
                .ProductTypeID = ProductTypeID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName
            }

            ' SQLParameters always yields nine entries, so this branch filters on every call.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredResults As IEnumerable(Of DataRow)
                Try
                    ' Each flag narrows the rows only when True: False keeps every row, and True
                    ' keeps rows whose column is True. A ProductTypeID of Nothing keeps every row.
                    ' For example, IsOnOrder True with ProductTypeID 3 keeps only rows that are on
                    ' order and have type 3.
                    filteredResults = MasterData.AsEnumerable.Where(
                    Function(row As DataRow)
                        'if no flag value has been passed in then return all records
                        'if no ProductTypeID value has been passed in then return all records
                        Return (Not result.IsCurrent OrElse (result.IsCurrent AndAlso row.Field(Of Boolean)(Fields.ISCURRENT))) AndAlso
                        (Not result.IsInStock OrElse (result.IsInStock AndAlso row.Field(Of Boolean)(Fields.ISINSTOCK))) AndAlso
                        (Not result.IsNotConsumable OrElse (result.IsNotConsumable AndAlso row.Field(Of Boolean)(Fields.ISNOTCONSUMABLE))) AndAlso
                        (Not result.IsOnOrder OrElse (result.IsOnOrder AndAlso row.Field(Of Boolean)(Fields.ISONORDER))) AndAlso
                        (Not result.IsPurchaseReq OrElse (result.IsPurchaseReq AndAlso row.Field(Of Boolean)(Fields.ISPURCHASEREQ))) AndAlso
                        ((result.ProductTypeID Is Nothing) OrElse (result.ProductTypeID IsNot Nothing AndAlso
                            row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = result.ProductTypeID))
                    End Function).Select(Function(row As DataRow) row)

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for JobProduct_Total", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
                ' supplies an empty table with the same columns.
                If filteredResults IsNot Nothing AndAlso filteredResults.Count > 0 Then
                    result.MasterData = filteredResults.CopyToDataTable
                Else
                    result.MasterData = MasterData.Clone
                End If
            Else
                ' Copy gives the caller its own table, so changes to the result leave the cached
                ' MasterData untouched.
                result.MasterData = MasterData.Copy
            End If
            Return result
        End Function
    End Class
End Namespace
