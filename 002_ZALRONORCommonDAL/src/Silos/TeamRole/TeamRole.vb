' Reads, saves and deletes team roles through stored procedures, keeping the results of reads in a
' per-instance in-memory cache. Get drops expired cache entries, reuses the newest cached table
' that can answer the request, or else runs the query and stores a new CacheItem; it then hands
' back a filtered copy built by CacheItem.ApplyLinq. Save and Delete run their procedure and then,
' whether or not it succeeded, call CacheExpiry to clear this and related caches on
' RENNONOR.DataLayer, so the next Get queries again. Each operation opens and closes its own
' connection using the credentials given to the constructor.
Option Explicit On
Option Infer Off
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.TeamRole

    Public Class API

#Region " Properties "


        ''' <summary>
        ''' Set once by the constructor and used by every OpenConn call in Get, Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds the cached result tables for this instance. Get removes expired entries and adds
        ''' new ones; CacheExpiry clears the list from outside. The thread-safe collection is used
        ''' as an unordered bag, so nothing depends on the order in which items come out.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TeamRole"

        ''' <summary>
        ''' Returns True only when exactly one cached item has this ID. Zero matches and duplicate
        ''' IDs both give False. IDs come from Date.Now.Ticks in Get.
        ''' </summary>
        Default Public ReadOnly Property [CacheExists](id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Get "

        ''' <summary>
        ''' IsActive defaults to False, which returns every row; True returns only active rows. The
        ''' caller always gets a new CacheItem from ApplyLinq, or the failed master item when the
        ''' query fails.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = False) As CacheItem

            ' Starts with no MasterData. If no cached candidate is chosen below, this empty item
            ' is what triggers the database query.
            Dim MasterCacheItem As New CacheItem(IsActive)
            Dim ReturnCacheItem As CacheItem
            Dim ErrorHandle As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Find a candidate master cache item
                For n As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each item present at the start is taken
                    ' exactly once. It is put back only if it has not yet expired, which prunes
                    ' stale entries before the search.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Newest expiry first, so the freshest usable item wins. An untruncated item
                ' fetched with IsActive False holds all rows and so serves any request. One
                ' fetched with True serves only True requests: a cached True item with a False
                ' request gives Not True OrElse True = False, so it is not reused. A truncated
                ' (IsMaxRows) item instead has to pass GeneralHelpers.ExactMatch.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(o As CacheItem) o.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
                            MasterCacheItem = item
                            Exit For
                        End If
                    Else
                        If Not item.IsActive OrElse item.IsActive = IsActive Then
                            MasterCacheItem = item
                            Exit For
                        End If
                    End If
                Next

                'Does a CacheItem already exist for this criteria?
                If MasterCacheItem.MasterData Is Nothing Then

                    'No              

                    'Populate Cache Item
                    MasterCacheItem.CacheItemID = Date.Now.Ticks
                    ' The procedure and root names identify this item in Finalise and in the
                    ' cache. The per-procedure timeout, expiry and row limit are looked up from
                    ' DataLayer below.
                    MasterCacheItem.ProcName = "usp_GetTeamRole"
                    MasterCacheItem.RootName = "TeamRole"

                    MasterCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    MasterCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamRole)
                    MasterCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamRole)
                    MasterCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamRole)

                    'Populate SQL Params
                    Dim cnn As New ZALRONOR.Common.DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim StartTicks As Long = Date.Now.Ticks
                    ' SQLParameters builds a fresh list on every read. The list kept here and the
                    ' one added to the command later therefore hold separate SqlParameter objects,
                    ' which matters because a SqlParameter can belong to only one command's
                    ' collection.
                    MasterCacheItem.Parameters = MasterCacheItem.SQLParameters

                    Try

                        'Show a Spinning HourGlass / Wait Cursor
                        RENNONOR.ShowDALHourGlass?.Invoke

                        'Open a new connection
                        cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        'Create a Command object
                        cmd = New SqlCommand With {.Connection = cnn.Conn, _
                            .CommandType = CommandType.StoredProcedure, _
                            .CommandTimeout = MasterCacheItem.QueryTimeout, _
                            .CommandText = MasterCacheItem.ProcName}

                        'Add parameters
                        cmd.Parameters.AddRange(MasterCacheItem.SQLParameters.ToArray)

                        'Run a Query
                        da.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads the rows. EndLoadData restores them and applies the
                        ' constraints once.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Check Max Rows
                        If MasterCacheItem.MaxRows IsNot Nothing AndAlso dt.Rows.Count > MasterCacheItem.MaxRows Then

                            'Set Flag
                            MasterCacheItem.IsMaxRows = True

                            ' MaxRows is nullable, and Nothing means no limit. Example: with
                            ' MaxRows 500 and 620 rows returned, the first 500 are kept and
                            ' IsMaxRows is set. The truncated table is then cached and reported
                            ' through HandleDALIsMaxRows.
                            dt = dt.AsEnumerable.Take(MasterCacheItem.MaxRows).CopyToDataTable()

                        End If

                        'Store the Master Data
                        MasterCacheItem.MasterData = dt

                        'Persist the CacheItem
                        Me.CacheItemList.Add(MasterCacheItem)

                        'Finish off
                        MasterCacheItem.Finalise(ErrorHandle, StartTicks, Nothing, Nothing, Nothing)

                    Catch ex As SqlException

                        'Finish off
                        MasterCacheItem.Finalise(ErrorHandle, StartTicks, Nothing, Nothing, ex)

                    Catch ex As Exception

                        'Finish off
                        MasterCacheItem.Finalise(ErrorHandle, StartTicks, Nothing, ex, Nothing)

                    Finally
                        ' Runs on success and failure alike, so each Get call releases its own
                        ' connection and adapter.
                        cnn?.CloseConn()
                        cnn.Dispose()
                        da.Dispose()
                    End Try

                    'Output Trace Info
                    If Not MasterCacheItem.Success Then
                        ' A failed query returns the unfiltered master item, which carries the
                        ' error recorded by Finalise. If the exception came before the Add above,
                        ' the item was never cached, so the next call retries the query.
                        Return MasterCacheItem
                    End If

                End If

                'Filter Data with Linq
                If MasterCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(MasterCacheItem)

                ' Filtering always produces new DataTables, so callers never hold the cached
                ' MasterData itself.
                ReturnCacheItem = MasterCacheItem.ApplyLinq(IsActive)

            Finally

                'Hide the HourGlass
                RENNONOR.HideDALHourGlass?.Invoke

            End Try

            Return ReturnCacheItem
        End Function

#End Region

#Region " Save "

        ''' <summary>
        ''' Returns a ProcResult rather than throwing. Database errors and other errors are recorded
        ''' by Finalise, and the related caches are cleared whatever the outcome.
        ''' </summary>
        Public Function [Save](HourlyRate As Decimal?, IsActive As Boolean, TeamRoleID As Integer?, TeamRoleName As String) As ProcResult

            Dim CallResult As ProcResult
            Dim Parameters As New List(Of SqlParameter)
            Dim ErrorHandle As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                Parameters.Add(ParameterHelper.CreateParameter("HourlyRate", SqlDbType.Money, ParameterDirection.Input, HourlyRate))
                Parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                ' InputOutput, so the value the procedure writes back can be read after
                ' ExecuteNonQuery and returned as ReturnValue.
                Parameters.Add(ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.InputOutput, TeamRoleID))
                Parameters.Add(ParameterHelper.CreateParameter("TeamRoleName", SqlDbType.VarChar, ParameterDirection.Input, TeamRoleName))

                CallResult = New ZALRONOR.Common.DAL.Framework.ProcResult() With {
                    .ProcName = "usp_SaveTeamRole",
                    .RootName = "TeamRole",
                    .Parameters = Parameters,
                    .ProcType = Constants.Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                'Show a Spinning HourGlass / Wait Cursor
                RENNONOR.ShowDALHourGlass?.Invoke

                'Open a new connection
                Dim cnn As New ZALRONOR.Common.DAL.Framework.Connection
                Dim cmd As SqlCommand
                Dim StartTicks As Long = Date.Now.Ticks
                Try

                    'Open a new connection
                    cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Create a Command object
                    cmd = New SqlCommand With {.Connection = cnn.Conn, _
                        .CommandType = CommandType.StoredProcedure, _
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTeamRole), _
                        .CommandText = CallResult.ProcName}

                    'Add parameters
                    cmd.Parameters.AddRange(Parameters.ToArray)

                    'Run the Query
                    cmd.ExecuteNonQuery()

                    'Check Parameter was returned
                    If cmd.Parameters.Item("@TeamRoleID").Value Is System.DBNull.Value Then
                        ' Thrown inside the inner Try, so the general Catch records it in
                        ' CallResult and it does not reach the caller.
                        Throw New Exception("No value was returned for TeamRoleID")
                    End If

                    ' The lookup by "@TeamRoleID" requires CreateParameter to have given the
                    ' parameter that name from "TeamRoleID".
                    CallResult.ReturnValue = cmd.Parameters.Item("@TeamRoleID").Value

                    'Finish off
                    CallResult.Finalise(ErrorHandle, StartTicks, Nothing, Nothing, Nothing)

                Catch ex As SqlException

                    'Finish off
                    CallResult.Finalise(ErrorHandle, StartTicks, Nothing, Nothing, ex)

                Catch ex As Exception

                    'Finish off
                    CallResult.Finalise(ErrorHandle, StartTicks, Nothing, ex, Nothing)

                Finally

                    ' Runs even when the save failed, so the caches of TeamRole and the related
                    ' entities are always emptied after a Save call.
                    CacheExpiry.ExpireSaveRelatedCache()
                    cnn?.CloseConn()
                    cnn.Dispose()
                End Try

                'Output Trace Info
                Return CallResult

            Finally
                'Hide the HourGlass
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

#End Region

#Region " Delete "

        ''' <summary>
        ''' Same flow as Save, but with a single input parameter and no output. ReturnValue is never
        ''' set here.
        ''' </summary>
        Public Function Delete(TeamRoleID As Integer?) As Framework.ProcResult

            Dim CallResult As ProcResult
            Dim Parameters As New List(Of SqlParameter)
            Dim ErrorHandle As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                Parameters.Add(ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID))

                CallResult = New ZALRONOR.Common.DAL.Framework.ProcResult() With {
                    .ProcName = "usp_DeleteTeamRole",
                    .RootName = "TeamRole",
                    .Parameters = Parameters,
                    .ProcType = Constants.Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                'Show a Spinning HourGlass / Wait Cursor
                RENNONOR.ShowDALHourGlass?.Invoke

                'Open a new connection
                Dim cnn As New ZALRONOR.Common.DAL.Framework.Connection
                Dim cmd As SqlCommand
                Dim StartTicks As Long = Date.Now.Ticks
                Try

                    'Open a new connection
                    cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    'Create a Command object
                    cmd = New SqlCommand With {.Connection = cnn.Conn, _
                        .CommandType = CommandType.StoredProcedure, _
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTeamRole), _
                        .CommandText = CallResult.ProcName}

                    'Add parameters
                    cmd.Parameters.AddRange(Parameters.ToArray)

                    'Run the Query
                    cmd.ExecuteNonQuery()

                    'Finish off
                    CallResult.Finalise(ErrorHandle, StartTicks, Nothing, Nothing, Nothing)

                Catch ex As SqlException

                    'Finish off
                    CallResult.Finalise(ErrorHandle, StartTicks, Nothing, Nothing, ex)

                Catch ex As Exception

                    'Finish off
                    CallResult.Finalise(ErrorHandle, StartTicks, Nothing, ex, Nothing)

                Finally

                    ' As in Save, the caches are cleared whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    cnn?.CloseConn()
                    cnn.Dispose()
                End Try

                'Output Trace Info
                Return CallResult

            Finally
                'Hide the HourGlass
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

#End Region

    End Class

    ''' <summary>
    ''' A cache entry for team roles. It adds the IsActive criterion to the framework CacheItem,
    ''' builds the procedure parameters from it, and derives filtered copies of its table.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property IsActive As Boolean

        ''' <summary>
        ''' Built anew on each read from the current IsActive value. It always holds exactly one
        ''' parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim ReturnList As New List(Of SqlParameter)

                ReturnList.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

                Return ReturnList

            End Get
        End Property

        ''' <summary>
        ''' Holds the same single IsActive parameter as SQLParameters. As a result, ApplyLinq's
        ''' count check always passes and the filtering branch is the one taken.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim ReturnList As New List(Of SqlParameter)

                'Add in all SQL Params
                ReturnList.AddRange(SQLParameters)

                Return ReturnList

            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Used by Get both for the empty master item and, in ApplyLinq, as the base for the
        ''' returned copy.
        ''' </summary>
        Public Sub New(IsActive As Boolean)
            MyBase.New()
            Me.IsActive = IsActive

        End Sub

        Public Overloads Function ApplyLinq(IsActive As Boolean) As CacheItem

            ' The initializer overwrites IsActive with the requested value, so the copy reflects
            ' the request and not the cached criterion. Only the members listed are carried over;
            ' IsMaxRows and Parameters are not.
            Dim ReturnCacheItem As New CacheItem(Me.IsActive) With {
                .IsActive = IsActive,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName
            }

            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim FilteredData As IEnumerable(Of DataRow)

                Try
                    ' Keeps every row when the requested IsActive is False. When it is True, only
                    ' rows whose ISACTIVE column is True are kept; for example, rows flagged True,
                    ' False, True give two rows. The query is deferred and actually runs at the
                    ' Count and CopyToDataTable calls below.
                    FilteredData = From row In Me.MasterData
                                             Where _
                                                 (Not ReturnCacheItem.IsActive OrElse (ReturnCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                                             Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TeamRole", ex)

                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result is built with
                ' Clone instead. Clone keeps the columns but holds no rows.
                If Not FilteredData Is Nothing AndAlso FilteredData.Count > 0 Then
                    ReturnCacheItem.MasterData = FilteredData.CopyToDataTable
                Else
                    'Create empty table
                    ReturnCacheItem.MasterData = Me.MasterData.Clone
                End If

            Else

                'No Filter
                ReturnCacheItem.MasterData = Me.MasterData.Copy

            End If

            Return ReturnCacheItem
        End Function

    End Class

    ''' <summary>
    ''' Column names used in the row.Field lookups. ISACTIVE drives the filter in ApplyLinq.
    ''' </summary>
    Public Module Fields

        Public HOURLYRATE As String = "HOURLYRATE"
        Public ISACTIVE As String = "ISACTIVE"
        Public TEAMROLEID As String = "TEAMROLEID"
        Public TEAMROLENAME As String = "TEAMROLENAME"

    End Module

    ''' <summary>
    ''' Clears the caches that a change to team roles can affect, including TeamRole's own. It also
    ''' sets IsRefreshMenuCount, which asks for the menu counts to be refreshed.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Called from the Finally block of Save. It clears the same caches as
        ''' ExpireDeleteRelatedCache, in the same order.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()

            RENNONOR.IsRefreshMenuCount = True

            RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()

            RENNONOR.DataLayer.TeamRole.CacheItemList.Clear()

            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()

            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()

            RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()

            RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()

            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Called from the Finally block of Delete. Its list matches ExpireSaveRelatedCache entry
        ''' for entry.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()

            RENNONOR.IsRefreshMenuCount = True

            RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()

            RENNONOR.DataLayer.TeamRole.CacheItemList.Clear()

            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()

            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()

            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()

            RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()

            RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()

            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
