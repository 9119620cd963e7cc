' Fetches rows from the usp_GetJobProduct_StockRequiredList stored procedure and keeps each result
' table in an in-process cache, so later requests can be answered without another database call.
' API.Get first prunes expired entries, then looks for a cached CacheItem whose filters cover the
' request. It queries the database only when no such item is found, and then adds the new item to
' CacheItemList. The chosen item then passes through CacheItem.ApplyLinq, which returns a new
' CacheItem holding only the rows that match the requested filters. CacheItemList is the state
' shared across calls, and CacheItem carries both the filter values and the SQL parameters built
' from them.
#If Not Debug Then
Imports System.Runtime.CompilerServices
#End If
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.ComponentModel

Namespace Silos.JobProduct_StockRequiredList

Public Class API
#Region " Data layer API methods "
    
    ''' <summary>
    ''' Connection details handed to Connection.OpenConn on every cache miss; they are set once, in
    ''' the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Entries leave this collection only through the expiry pruning in Get, which takes each item
    ''' and re-adds those not yet expired.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobProduct_StockRequiredList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so an absent ID and a duplicated one
    ''' both give False; IDs come from DateTime.Now.Ticks at the time of the database query.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Each argument narrows the result: Nothing for an ID, or False for IsConsumable, means no
    ''' filter on that column. Returns the cached or freshly queried item after filtering, or the
    ''' unfiltered item when the query did not succeed.
    ''' </summary>
    Public Function [Get](
        Optional ByVal ClientID As Integer? = Nothing,
        Optional ByVal IsConsumable As Boolean = False,
        Optional ByVal JobID As Integer? = Nothing,
        Optional ByVal ProductID As Integer? = Nothing,
        Optional ByVal ProductTypeID As Integer? = Nothing,
        Optional ByVal SupplierID As Integer? = Nothing) As CacheItem
        
        ' Starts as an empty item carrying the request's filters. A cache hit replaces it; with no
        ' hit its MasterData stays Nothing, and that triggers the database query below.
        Dim store = New CacheItem(ClientID, IsConsumable, JobID, ProductID, ProductTypeID, SupplierID)
        
        Dim msgContext As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Remove expired cache items.
            For n = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Count is read once when the loop starts, so each item present then is taken
                ' once. The default backing store is a FIFO queue, so unexpired items go to the
                ' back and the loop cycles through every item, while expired ones are simply not
                ' re-added.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Check result set in cache.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' Items are scanned newest expiry first, so the freshest match wins. A truncated
                ' result set lacks the rows beyond MaxRows, so it cannot be narrowed to serve a
                ' different request and is reused only when all six filters match exactly.
                If item.IsMaxRows Then
                    If ExactMatch(item.ClientID, ClientID) AndAlso ExactMatch(item.IsConsumable, IsConsumable) AndAlso ExactMatch(item.JobID, JobID) AndAlso ExactMatch(item.ProductID, ProductID) AndAlso ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso ExactMatch(item.SupplierID, SupplierID) Then
                        store = item
                        Exit For
                    End If
                Else
                    ' A complete result set serves any request that is at least as narrow: every
                    ' filter the item was fetched with must equal the request's, and a filter the
                    ' item left as Nothing accepts any request value. For example, an item fetched
                    ' with only ClientID 5 serves a request for ClientID 5 and JobID 7, and
                    ' ApplyLinq then narrows it to JobID 7; a request for ClientID 6 skips it.
                    If item.ClientID IsNot Nothing AndAlso Not ExactMatch(item.ClientID, ClientID) Then
                        Continue For
                    End If
                    ' An item fetched with IsConsumable True holds only consumable rows, so it
                    ' serves only True requests; an item fetched with False holds both kinds and
                    ' serves either.
                    If item.IsConsumable AndAlso item.IsConsumable <> IsConsumable Then
                        Continue For
                    End If
                    If item.JobID IsNot Nothing AndAlso Not ExactMatch(item.JobID, JobID) Then
                        Continue For
                    End If
                    If item.ProductID IsNot Nothing AndAlso Not ExactMatch(item.ProductID, ProductID) Then
                        Continue For
                    End If
                    If item.ProductTypeID IsNot Nothing AndAlso Not ExactMatch(item.ProductTypeID, ProductTypeID) Then
                        Continue For
                    End If
                    If item.SupplierID IsNot Nothing AndAlso Not ExactMatch(item.SupplierID, SupplierID) Then
                        Continue For
                    End If
                    store = item
                    Exit For
                End If
            Next

            ' No cache hit: store is still the item built from the request, so it is filled from
            ' the database and cached.
            If store.MasterData Is Nothing Then
                ' The tick count doubles as the item's ID, which CacheExists looks up.
                store.CacheItemID = DateTime.Now.Ticks
                store.ProcName = "usp_GetJobProduct_StockRequiredList"
                store.RootName = "JobProduct_StockRequiredList"

                ' Threshold, timeout, expiry minutes and row limit are looked up per procedure
                ' from RENNONOR.DataLayer.
                store.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                store.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobProduct_StockRequiredList)
                store.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobProduct_StockRequiredList)
                store.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobProduct_StockRequiredList)

                Dim conn = New Connection
                Dim sqlComm As SqlClient.SqlCommand
                Dim sqlDA = New SqlClient.SqlDataAdapter
                Dim sqlDT = New DataTable
                Dim startTicks = Date.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on each read, so the list stored
                ' here and the set added to the command below are separate instances; a
                ' SqlParameter cannot belong to two command parameter collections at once.
                store.Parameters = store.SQLParameters
                Try
                    ' The hourglass is shown only on the database path, but the outer Finally
                    ' hides it on every call, cache hits included.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlComm = New SqlClient.SqlCommand
                    With sqlComm
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = store.QueryTimeout
                        .CommandText = store.ProcName
                        .Parameters.AddRange(store.SQLParameters.ToArray)
                    End With
                    sqlDA.SelectCommand = sqlComm
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill runs; EndLoadData restores them.
                    sqlDT.BeginLoadData()
                    sqlDA.Fill(sqlDT)
                    sqlDT.EndLoadData()
        
                    Dim returnedRows = sqlDT.Rows.Count
                    ' Rows beyond MaxRows are dropped and the item is flagged. For example, with
                    ' MaxRows 1000 and 1500 rows returned, the first 1000 are kept, and IsMaxRows
                    ' then limits later reuse to exact matches.
                    If returnedRows > store.MaxRows Then
                        store.IsMaxRows = True
                        sqlDT = sqlDT.AsEnumerable.Take(store.MaxRows).CopyToDataTable
                    End If         
                    store.MasterData = sqlDT
                    ' The item is cached before Finalise runs; an exception skips this Add, so a
                    ' failed query is not cached.
                    CacheItemList.Add(store)
                    store.Finalise(msgContext, startTicks, Nothing, Nothing, Nothing)
                Catch ex As SqlClient.SqlException
                    store.Finalise(msgContext, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    store.Finalise(msgContext, startTicks, Nothing, ex, Nothing)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    sqlDA.Dispose()
                End Try
            
                ' When Success is False the item is returned without filtering; after a failure
                ' its MasterData can still be Nothing, which ApplyLinq could not query.
                If store.Success = False Then
                   Return store
                End If
                
            End If
            
            ' Runs for cached and fresh truncated items alike, so the handler sees every result
            ' that was cut to MaxRows.
            If store.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(store)
            End If
            ' Filtering yields a new item, so the cached MasterData is not handed to the caller
            ' directly.
            Return store.ApplyLinq(ClientID, IsConsumable, JobID, ProductID, ProductTypeID, SupplierID)   
        
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
        
    End Function


#End Region

#Region " Data layer API LINQ methods "

#End Region

End Class

Public Class CacheExpiry
    
End Class

''' <summary>
''' Item held in the cache.
''' <para>Individual properties of this item are compared with each other and with the data layer API method parameters to determine if two item contexts are the same.</para>
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    
    ''' <summary>
    ''' These six values serve as the cache key compared in Get, as the stored procedure inputs and
    ''' as the ApplyLinq row filter.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property IsConsumable As Boolean
    Public Property JobID As Integer?
    Public Property ProductID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property SupplierID As Integer?

    ''' <summary>
    ''' Builds a new list in procedure parameter order on each read, passing Nothing IDs to
    ''' CreateParameter as they stand.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim paramList As New List(Of SqlClient.SqlParameter)

            paramList.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            paramList.Add(CreateParameter("IsConsumable", SqlDbType.Bit, ParameterDirection.Input, IsConsumable))
            paramList.Add(CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            paramList.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            paramList.Add(CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
            paramList.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            
            Return paramList
        End Get
    End Property

    ''' <summary>
    ''' A new list holding a fresh set of the same parameters; ApplyLinq only checks that it is not
    ''' empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim sqlParameters As New List(Of SqlClient.SqlParameter)
            sqlParameters.AddRange(SQLParameters)
            Return sqlParameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves every ID Nothing and IsConsumable False, which is the no-filter state.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(
            ClientID As Integer?,
            IsConsumable As Boolean,
            JobID As Integer?,
            ProductID As Integer?,
            ProductTypeID As Integer?,
            SupplierID As Integer?)            
        Me.ClientID = ClientID
        Me.IsConsumable = IsConsumable
        Me.JobID = JobID
        Me.ProductID = ProductID
        Me.ProductTypeID = ProductTypeID
        Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Copies this item's cache metadata onto a new item carrying the request's filters and keeps
    ''' only the matching rows; this item and its MasterData are left unchanged.
    ''' </summary>
    Public Function ApplyLinq(
        ClientID As Integer?,
        IsConsumable As Boolean,
        JobID As Integer?,
        ProductID As Integer?,
        ProductTypeID As Integer?,
        SupplierID As Integer?) As CacheItem

        ' The new item is built from this item's filters and then overwritten with the request's,
        ' because the result must describe the request it answers.
        Dim paramMatched As New CacheItem(Me.ClientID, Me.IsConsumable, Me.JobID, Me.ProductID, Me.ProductTypeID, Me.SupplierID)

        paramMatched.ClientID = ClientID
        paramMatched.IsConsumable = IsConsumable
        paramMatched.JobID = JobID
        paramMatched.ProductID = ProductID
        paramMatched.ProductTypeID = ProductTypeID
        paramMatched.SupplierID = SupplierID

        'copy cache entry values across
        paramMatched.CacheItemID = CacheItemID
        paramMatched.CacheExpiryMins = CacheExpiryMins
        paramMatched.ExpiryDateTime = ExpiryDateTime
        paramMatched.ProcName = ProcName
        paramMatched.RootName = RootName

        Dim filteredData As IEnumerable(Of DataRow)
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Try
                ' A filter left as Nothing accepts every row, and a set one requires an equal
                ' column value. IsConsumable False accepts all rows, while True requires
                ' ISCONSUMABLE to be true. Column names come from Fields.
                filteredData = From row In MasterData
                        Where If(paramMatched.ClientID IsNot Nothing, paramMatched.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = paramMatched.ClientID, True) AndAlso
                              ((paramMatched.IsConsumable = CBool(False)) OrElse (paramMatched.IsConsumable = CBool(True) AndAlso row.Field(Of Boolean)(Fields.ISCONSUMABLE) = CBool(paramMatched.IsConsumable))) AndAlso
                              If(paramMatched.JobID IsNot Nothing, paramMatched.JobID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.JOBID) = paramMatched.JobID, True) AndAlso
                              If(paramMatched.ProductID IsNot Nothing, paramMatched.ProductID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = paramMatched.ProductID, True) AndAlso
                              If(paramMatched.ProductTypeID IsNot Nothing, paramMatched.ProductTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = paramMatched.ProductTypeID, True) AndAlso
                              If(paramMatched.SupplierID IsNot Nothing, paramMatched.SupplierID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = paramMatched.SupplierID, True)
                        Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for JobProduct_StockRequiredList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is
            ' an empty clone with the same columns instead.
            If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                paramMatched.MasterData = filteredData.CopyToDataTable()
            Else
                paramMatched.MasterData = MasterData.Clone 'returns empty table
            End If
        Else
            paramMatched.MasterData = MasterData.Copy 'returns a copy of the original table as per data layer API method parameters
        End If
        
        Return paramMatched

    End Function

End Class

End Namespace
