Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers


Namespace Silos.DBScheduleJobTable
    ''' <summary>
    ''' Unlike DBProcData, this keeps one cached item per JobID and returns the cached instance
    ''' itself rather than a copy.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBScheduleJobTable"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' A cache item exists when it is current (within the expiry date-time)
        ''' </summary>
        ''' <param name="id">The CacheID to find - relates to the CacheItemID assigned by the Get method</param>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property
        ''' <summary>
        ''' Searches the cache list.
        ''' If the cache item is expired it is removed.
        ''' If the cache item is not expired the latest item is used for caching
        ''' If the cache item does not exist, it is added to the cache if the stored proc runs successfully
        ''' </summary>
        Public Function [Get](Optional JobID As Integer? = Nothing) As CacheItem
            ' The new item starts with the requested JobID, so a cache miss queries and caches
            ' data for that job only.
            Dim item As New CacheItem(JobID)
            Dim instanceName As String = Nothing
            ' This is set before any cache check, so cache hits also count as activity.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                'remove all out of date cache items
                For takeIndex As Integer = 1 To CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                'get the latest in date cache item
                For Each validItem As CacheItem In (From genericItem As CacheItem In CacheItemList Order By genericItem.ExpiryDateTime Descending)
                    If validItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(validItem.JobID, JobID) Then
                            item = validItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(validItem.JobID, JobID) Then
                            item = validItem
                            Exit For
                        End If
                    End If
                Next

                'if item.mastertable is nothing then the cache item has expired or it has never been set before
                'get from DB only if the ID is new
                If item.MasterData Is Nothing Then
                    ' Ticks gives a long id tied to load time, and CacheExists looks it up.
                    item.CacheItemID = Date.Now.Ticks
                    item.ProcName = "usp_System_GetDBScheduleJobTable"
                    item.RootName = "DBScheduleJobTable"

                    'set the proc timeout - for this autogen default to the project value or the sql connect timout if 0
                    item.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold

                    'if the config property is not set, then the timeout defaults to the sql default 30 secs
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduleJobTable)

                    'if the config property is set to null then the item will not expire and will be cached for the IIS pool process lifetime
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduleJobTable)

                    ' Nothing means no cap, because the check below is skipped.
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduleJobTable)

                    'create instances of the database objects
                    Dim cn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    'get from db
                    Dim startTimer = DateTime.Now.Ticks
                    item.Parameters = item.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New System.Data.SqlClient.SqlCommand() With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        ' Reading SQLParameters again builds new SqlParameter objects, so the
                        ' command never gets the ones stored in Parameters. SqlClient rejects a
                        ' parameter that another command already holds.
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        ' EndLoadData checks constraints again and can throw into the general
                        ' Catch.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount = dt.Rows.Count
                        ' With MaxRows 500 and 620 rows, the first 500 are kept and IsMaxRows is
                        ' set. A count equal to MaxRows is not flagged.
                        If item.MaxRows IsNot Nothing AndAlso rowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
                        End If
                        ' Set before Add, so a failed load leaves nothing cached and the next call
                        ' retries.
                        item.MasterData = dt

                        'add to the collection
                        CacheItemList.Add(item)

                        'set the finalisation
                        item.Finalise(instanceName, startTimer, Nothing, Nothing, Nothing)
                    Catch ex As Data.SqlClient.SqlException
                        item.Finalise(instanceName, startTimer, Nothing, Nothing, ex)
                    Catch ex As Exception
                        item.Finalise(instanceName, startTimer, Nothing, ex, Nothing)
                    Finally
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    'if the SP call failed - return the cache item prematurely to show the result
                    If Not item.Success Then Return item
                End If

                ' IsMaxRows stays on the cached item, so cache hits of a capped table fire this
                ' callback too.
                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

                ' This is the cached instance itself, so any change a caller makes to MasterData
                ' is seen by later hits.
                Return item
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property JobID As Nullable(Of Int32)
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim list As New List(Of SqlClient.SqlParameter)

                ' JobID is sent to the proc, so each JobID gets its own query and its own cache
                ' entry.
                list.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

                Return list
            End Get
        End Property

        ''' <summary>
        ''' This only repeats SQLParameters, and no in-memory filtering is applied to this table.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim list As New List(Of SqlClient.SqlParameter)
                list.AddRange(SQLParameters)
                Return list
            End Get
        End Property

        Public Sub New()
        End Sub
        Public Sub New(JobID As Nullable(Of Int32))
            Me.JobID = JobID

        End Sub

    End Class
End Namespace
Namespace Silos.DBScheduleJobTable
    Public Module Fields
        Public JOBID As String = "JOBID"
        Public TABLENAME As String = "TABLENAME"
        Public JOBTABLEID As String = "JOBTABLEID"
    End Module
End Namespace
Namespace Silos.DBScheduleJobTable
    Public Class CacheExpiry

    End Class
End Namespace
