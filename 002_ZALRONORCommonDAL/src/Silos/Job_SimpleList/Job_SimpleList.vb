' Returns the job simple list from usp_GetJob_SimpleList, filtered by an optional ClientID and an
' IsActive flag, and reuses in-memory results where it can. API.Get first drops expired cache
' entries, then searches the rest, latest expiry first, for an entry able to answer the request.
' When none fits, it calls the procedure, cuts the rows at MaxRows and stores the new CacheItem.
' The chosen entry is then narrowed by CacheItem.ApplyLinq into a new CacheItem holding a new
' table, so callers are handed a new table built from the cached rows, never the cached DataTable
' object. Fields supplies the column names the filter reads.
Imports System.Data.Common
Imports ZALRONOR.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.Job_SimpleList
    
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Job_SimpleList"
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' IsActive defaults to Nothing, which for a Boolean is False.
        ''' </summary>
        Public Function [Get](
                                Optional ByVal ClientID As Integer? = Nothing,
                                Optional ByVal IsActive As Boolean = Nothing
                                ) As CacheItem

            Dim cacheInstance As New CacheItem(ClientID, IsActive)
            Dim errorInstance As String = Nothing

            ZALRONOR.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                'lazy cleanup
                For n = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Searching by latest expiry first picks the freshest entry that qualifies.
                For Each cacheEntry In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated entry may be missing rows, so it is reused only when both
                    ' ClientID and IsActive match the request exactly.
                    If cacheEntry.IsMaxRows Then
                        If ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cacheEntry.ClientID, ClientID) AndAlso
                            ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cacheEntry.IsActive, IsActive) Then
                            cacheInstance = cacheEntry
                            Exit For
                        End If
                    Else
                        'not max rows then need to filter
                        If cacheEntry.ClientID.HasValue Then
                            If Not ZALRONOR.Common.Helpers.GeneralHelpers.ExactMatch(cacheEntry.ClientID, ClientID) Then Continue For
                        End If
                        ' An entry fetched with IsActive True serves only IsActive True requests,
                        ' while an entry fetched with False is accepted for either value.
                        If cacheEntry.IsActive Then
                            If cacheEntry.IsActive <> IsActive Then Continue For
                        End If

                        cacheInstance = cacheEntry
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no entry matched, so cacheInstance is the
                ' new item built from the request's values.
                If cacheInstance.MasterData Is Nothing Then
                    cacheInstance.CacheItemID = System.DateTime.Now.Ticks
                    cacheInstance.ProcName = "usp_GetJob_SimpleList"
                    cacheInstance.RootName = "Job_SimpleList"
                    cacheInstance.PerformanceLogThreshold = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    cacheInstance.QueryTimeout = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJob_SimpleList)
                    cacheInstance.CacheExpiryMins = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJob_SimpleList)
                    cacheInstance.MaxRows = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJob_SimpleList)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adap As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim procStartTick = System.DateTime.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on every read, so the command
                    ' below gets its own instances, separate from those kept in Parameters.
                    cacheInstance.Parameters = cacheInstance.SQLParameters
                    Try
                        ZALRONOR.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheInstance.QueryTimeout,
                            .CommandText = cacheInstance.ProcName
                        }
                        cmd.Parameters.AddRange(cacheInstance.SQLParameters.ToArray)

                        adap.SelectCommand = cmd
                        ' Notifications and constraint checks are suspended while the table is
                        ' filled and restored by EndLoadData.
                        dt.BeginLoadData()
                        adap.Fill(dt)
                        dt.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and IsMaxRows is set. If MaxRows is 0 and rows come back, Take yields no
                        ' rows and CopyToDataTable throws, which the Catch below records.
                        If dt.Rows.Count > cacheInstance.MaxRows Then
                            cacheInstance.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(cacheInstance.MaxRows).CopyToDataTable
                        End If

                        cacheInstance.MasterData = dt
                        ' The item is added to the cache before Finalise runs.
                        Me.CacheItemList.Add(cacheInstance)
                        cacheInstance.Finalise(errorInstance, procStartTick)

                    Catch exSql As SqlException
                        cacheInstance.Finalise(errorInstance, procStartTick, sqlException:=exSql)
                    Catch ex As Exception
                        cacheInstance.Finalise(errorInstance, procStartTick, exception:=ex)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adap.Dispose()
                    End Try

                    ' A failed item is returned as it is, without filtering or the max-rows
                    ' handler.
                    If Not cacheInstance.Success Then
                        Return cacheInstance
                    End If
                End If

                ' Raised for a truncated entry whether it was just fetched or taken from the
                ' cache.
                If cacheInstance.IsMaxRows Then
                    ZALRONOR.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheInstance)
                End If
                Return cacheInstance.ApplyLinq(ClientID, IsActive)
            Finally
                ZALRONOR.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
    
    Public Class CacheExpiry

    End Class
    
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' ClientID and IsActive record the filters the entry was fetched with; ApplyLinq's result
        ''' carries the request's values instead.
        ''' </summary>
        Public Property [ClientID] As Integer?
        Public Property [IsActive] As Boolean
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
                Return parameters
            End Get
        End Property
        ''' <summary>
        ''' Holds the same two parameters as SQLParameters, so the non-empty check in ApplyLinq is
        ''' met and filtering takes place.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal ClientID As Integer?, ByVal IsActive As Boolean
                            )
            Me.ClientID = ClientID
            Me.IsActive = IsActive

        End Sub

        ''' <summary>
        ''' Builds a new CacheItem that keeps this entry's ID, expiry and procedure names but the
        ''' requested filters. Rows are kept when they match the ClientID, if one is given, and,
        ''' when IsActive is True, only if their ISACTIVE column is True. Example: for a request
        ''' (Nothing, True) over 10 rows with 7 active, the result holds those 7 rows.
        ''' </summary>
        Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal IsActive As Boolean
                                    ) As CacheItem

            Dim linqResult As New CacheItem(Me.ClientID, Me.IsActive)
            linqResult.ClientID = ClientID
            linqResult.IsActive = IsActive
            linqResult.CacheItemID = Me.CacheItemID
            linqResult.CacheExpiryMins = Me.CacheExpiryMins
            linqResult.ExpiryDateTime = Me.ExpiryDateTime
            linqResult.ProcName = Me.ProcName
            linqResult.RootName = Me.RootName

            Dim linqReturnData As IEnumerable(Of DataRow)
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Try
                    ' The query runs lazily, so a row.Field error is raised when Count or
                    ' CopyToDataTable enumerates it below, not inside this Try.
                    linqReturnData = From row In Me.MasterData
                                     Where (Not linqResult.ClientID.HasValue OrElse (linqResult.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = linqResult.ClientID)) AndAlso
                                           (Not linqResult.IsActive OrElse (linqResult.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                                     Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Job_SimpleList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone is
                ' used instead: it returns an empty table with the same columns rather than
                ' Nothing.
                If linqReturnData IsNot Nothing AndAlso linqReturnData.Count > 0 Then
                    linqResult.MasterData = linqReturnData.CopyToDataTable
                Else
                    linqResult.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy keeps every row and the schema in a new table.
                linqResult.MasterData = Me.MasterData.Copy
            End If

            Return linqResult

        End Function

    End Class
    
    ''' <summary>
    ''' Of these names, ApplyLinq reads only CLIENTID and ISACTIVE.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public HASOPENPRODUCTIONLIST As String = "HASOPENPRODUCTIONLIST"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISCURRENT As String = "ISCURRENT"
        Public ISREADYTOPURCHASE As String = "ISREADYTOPURCHASE"
        Public JOBFULLNAME As String = "JOBFULLNAME"
        Public JOBID As String = "JOBID"
    End Module
End Namespace
