' Serves user-role security rows from a stored procedure through an in-memory cache of result
' sets. API.Get first drops expired entries, then looks for a cached set whose parameters cover
' the request. Only on a miss does it open a connection, run the procedure and add the new set to
' CacheItemList. Either way the chosen set is narrowed by CacheItem.ApplyLinq, which returns a new
' item, so cached tables are not filtered in place. Sets cut off at MaxRows are flagged, and later
' requests reuse them only on an exact parameter match.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.DBUserRoleSecurity_List

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserRoleSecurity_List"
        ''' <summary>
        ''' True only when exactly one cached set has this ID. IDs come from Date.Now.Ticks at fetch
        ''' time, so the result is False both when no set matches and when two sets were fetched in
        ''' the same tick.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' IsUserDefined defaults to Nothing, which for a Boolean is False, so leaving it out asks
        ''' for all rows rather than only user-defined ones. Returns a filtered copy of a cached or
        ''' freshly fetched set, or the unfiltered item when the query fails.
        ''' </summary>
        Public Function [Get](Optional IsUserDefined As Boolean = Nothing, Optional SecurityGroupID As Integer? = Nothing, Optional UserRoleID As Integer? = Nothing) As CacheItem

            Dim resultItem As CacheItem = New CacheItem(IsUserDefined, SecurityGroupID, UserRoleID)
            Dim UserName As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Remove any expired items from cache
                Dim expiredItem As CacheItem = Nothing
                ' The count is read once, so each item present at the start is taken once and put
                ' back only if its expiry is still in the future; an expired item is simply not
                ' re-added.
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Process the items in reverse order to get the latest first when there may be overlapping ranges of different cache sets.
                Dim cachedItem As CacheItem
                ' Newest expiry first, so when several cached sets could cover the request, the
                ' most recently fetched one wins.
                For Each cachedItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' A truncated set may lack rows the request needs, so it is reused only when
                    ' all three parameters match the request exactly.
                    If cachedItem.IsMaxRows Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsUserDefined, IsUserDefined) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SecurityGroupID, SecurityGroupID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.UserRoleID, UserRoleID) Then
                            resultItem = cachedItem
                            Exit For
                        End If
                    Else
                        ' An untruncated set can be reused when it is at least as broad as the
                        ' request: a set fetched with IsUserDefined False holds both kinds of
                        ' rows, and a Nothing ID means all IDs. Example: a set fetched with
                        ' SecurityGroupID Nothing serves a request for group 5, and ApplyLinq
                        ' later keeps only the group 5 rows, while a set fetched for group 3 is
                        ' skipped.
                        If cachedItem.IsUserDefined AndAlso cachedItem.IsUserDefined <> IsUserDefined Then Continue For
                        If cachedItem.SecurityGroupID IsNot Nothing AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SecurityGroupID, SecurityGroupID) = False Then Continue For
                        If cachedItem.UserRoleID IsNot Nothing AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.UserRoleID, UserRoleID) = False Then Continue For

                        resultItem = cachedItem
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no cached set was chosen, so this branch
                ' is the cache miss.
                If resultItem.MasterData Is Nothing Then

                    ' The fetch time in ticks becomes the cache key that CacheExists tests.
                    resultItem.CacheItemID = Date.Now.Ticks
                    resultItem.ProcName = "usp_Permissions_GetDBUserRoleSecurity_List"
                    resultItem.RootName = "DBUserRoleSecurity_List"
                    resultItem.PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold
                    resultItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity_List)
                    resultItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity_List)
                    resultItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity_List)

                    Dim dbConnection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim resultTable As New DataTable

                    Dim startTicks As Long = Date.Now.Ticks
                    resultItem.Parameters = resultItem.SQLParameters

                    Try
                        ' Shown only on a cache miss, but the outer Finally hides it on every
                        ' call.
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        'LOGIC
                        dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        command = New SqlCommand
                        With command
                            .Connection = dbConnection.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = resultItem.QueryTimeout
                            .CommandText = resultItem.ProcName
                            .Parameters.AddRange(resultItem.SQLParameters.ToArray)
                        End With

                        adapter.SelectCommand = command

                        resultTable.BeginLoadData()
                        adapter.Fill(resultTable)
                        resultTable.EndLoadData()

                        Dim rowCount As Integer = resultTable.Rows.Count

                        ' Example: with MaxRows 1000 and 1500 rows returned, only the first 1000
                        ' rows are kept and IsMaxRows is set, which later limits reuse of this set
                        ' to exact matches.
                        If rowCount > resultItem.MaxRows Then
                            resultItem.IsMaxRows = True
                            resultTable = (From t In resultTable Take resultItem.MaxRows).CopyToDataTable
                        End If

                        resultItem.MasterData = resultTable

                        ' Reached only after a successful fill, so a query that throws adds
                        ' nothing to the cache.
                        CacheItemList.Add(resultItem)

                        resultItem.Finalise(UserName, startTicks, Nothing, Nothing, Nothing)

                    Catch ex As SqlException
                        resultItem.Finalise(UserName, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        resultItem.Finalise(UserName, startTicks, Nothing, ex, Nothing)
                    Finally
                        dbConnection?.CloseConn()
                        dbConnection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed fetch is returned as it is, with no max-rows callback and no
                    ' filtering.
                    If resultItem.Success = False Then Return resultItem

                End If

                If resultItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)

                ' Filters down to the caller's own parameters, since a cached set may be broader
                ' than the request.
                resultItem = resultItem.ApplyLinq(IsUserDefined, SecurityGroupID, UserRoleID)

                Return resultItem

            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        ' INPUT PARAMETERS(MATCH EXACT STORED PROC)
        Public Property IsUserDefined As Boolean
        Public Property SecurityGroupID As Integer?
        Public Property UserRoleID As Integer?

        ''' <summary>
        ''' Built fresh on each read. The names must match the stored procedure's parameters, and
        ''' Nothing IDs are handed to ParameterHelper unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params = New List(Of SqlParameter)
                params.Add(ParameterHelper.CreateParameter("IsUserDefined", SqlDbType.Bit, ParameterDirection.Input, Me.IsUserDefined))
                params.Add(ParameterHelper.CreateParameter("SecurityGroupID", SqlDbType.Int, ParameterDirection.Input, Me.SecurityGroupID))
                params.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID))
                Return params
            End Get
        End Property


        Public Sub New()
            'For API usage
        End Sub

        ' CONSTRUCTOR (SAME PARAMETERS AS STORED PROC)
        Public Sub New(IsUserDefined As Boolean, SecurityGroupID As Integer?, UserRoleID As Integer?)
            Me.IsUserDefined = IsUserDefined
            Me.SecurityGroupID = SecurityGroupID
            Me.UserRoleID = UserRoleID
        End Sub

        ''' <summary>
        ''' Always holds the same three parameters as SQLParameters, so the count that ApplyLinq
        ''' tests is three.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params = New List(Of SqlParameter)
                params.AddRange(Me.SQLParameters)
                Return params
            End Get
        End Property

        ' APPLY LINQ FILTER(MATCH PARAMETERS IN STORED PROC - LINQ NULLABLES WORK
        Public Function ApplyLinq(IsUserDefined As Boolean, SecurityGroupID As Integer?, UserRoleID As Integer?) As CacheItem

            Dim filteredRowsOnly As IEnumerable(Of DataRow)

            Dim Item As CacheItem = New CacheItem(Me.IsUserDefined, Me.SecurityGroupID, Me.UserRoleID)

            ' UPDATE LINQ VARS PASSED IN
            Item.IsUserDefined = IsUserDefined
            Item.SecurityGroupID = SecurityGroupID
            Item.UserRoleID = UserRoleID

            ' UPDATE BASE CLASS VARS

            Item.CacheItemID = Me.CacheItemID
            Item.CacheExpiryMins = Me.CacheExpiryMins
            Item.ExpiryDateTime = Me.ExpiryDateTime
            Item.ProcName = Me.ProcName
            Item.RootName = Me.RootName

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Try
                    ' Each test passes when its filter is unset. IsUserDefined False keeps every
                    ' row, while True keeps only rows whose ISUSERDEFINED column is true. A
                    ' Nothing ID keeps every row; otherwise the column must equal that ID.
                    ' Example: a request of (True, Nothing, 7) keeps the user-defined rows of role
                    ' 7 from any security group.
                    filteredRowsOnly = From row In Me.MasterData
                                       Where (Item.IsUserDefined = False OrElse (Item.IsUserDefined AndAlso row.Field(Of Boolean)(Fields.ISUSERDEFINED))) _
                                       AndAlso (If(Item.SecurityGroupID Is Nothing, True, (If(Item.SecurityGroupID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.SECURITYGROUPID)) = If(Item.SecurityGroupID Is Nothing, Nothing, Item.SecurityGroupID)))) _
                                       AndAlso (If(Item.UserRoleID Is Nothing, True, (If(Item.UserRoleID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.USERROLEID)) = If(Item.UserRoleID Is Nothing, Nothing, Item.UserRoleID))))
                                       Select row
                Catch ex As Exception
                    ' Wraps failures, such as a missing column or a wrong column type, so the silo
                    ' name appears in the message.
                    Throw New Exception("Linq filtering exception for DBUserRoleSecurity_List", ex)
                End Try
                If filteredRowsOnly IsNot Nothing AndAlso filteredRowsOnly.Count > 0 Then
                    Item.MasterData = filteredRowsOnly.CopyToDataTable
                Else
                    ' Clone copies the columns without the rows, so a request with no matching
                    ' rows gets an empty table of the same shape.
                    Item.MasterData = Me.MasterData.Clone
                End If
            Else
                Item.MasterData = Me.MasterData.Copy
            End If


            Return Item

        End Function


    End Class
    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads ISUSERDEFINED, SECURITYGROUPID
    ''' and USERROLEID by these names.
    ''' </summary>
    Public Module Fields

        Public ISUSERDEFINED As String = "ISUSERDEFINED"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
        Public SECURITYGROUPID As String = "SECURITYGROUPID"
        Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
        Public USERROLESECURITYID As String = "USERROLESECURITYID"
    End Module

End Namespace
