' Serves job records from the database through stored procedures and keeps fetched results in an
' in-memory cache owned by each API instance. [Get] first drops expired entries from
' CacheItemList, then looks for a live entry whose JobID matches, and only runs usp_GetJob when no
' entry holds data, capping the rows before caching them. Save and Delete run usp_SaveJob and
' usp_DeleteJob on a new connection per call and then call CacheExpiry so related cached reads can
' be cleared. Database exceptions are caught and handed to Finalise on the returned object instead
' of propagating, and the hourglass hide callback runs in an outer Finally on every exit.
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Job
    ''' <summary>
    ''' Each instance holds its own credentials and its own cache list, so cached entries are not
    ''' shared between separate API objects.
    ''' </summary>
    Public Class API

#Region "Boilerplate code. Copy & paste - no need to modify!"
        ''' <summary>
        ''' Set once by the constructor and passed to every OpenConn call in this class.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every call on this instance; [Get] both prunes it and appends to it, and the
        ''' pruning loop depends on the default FIFO queue behind BlockingCollection so that each
        ''' TryTake reaches a different entry.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Job"

        ''' <summary>
        ''' True only when exactly one cached entry carries the id; no match and duplicate ids both
        ''' give False. Ids are the tick counts stamped when entries were loaded.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From c In CacheItemList Where c.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region


#Region "Get Cache Item"

        ''' <summary>
        ''' Returns a live cached item for JobID when there is one, otherwise a newly loaded item;
        ''' when the load throws, the returned item carries the error from Finalise and is not added
        ''' to the cache.
        ''' </summary>
        Public Function [Get](Optional ByVal JobID As Integer? = Nothing) As CacheItem

            Dim cacheRow As CacheItem = New CacheItem(JobID)
            Dim errMessage As String = Nothing

            ' Stamped before any work, so cache hits count as activity too.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                Dim taken As CacheItem = Nothing
                ' With 3 entries of which 1 has expired, three TryTake calls walk the queue once
                ' and the 2 live entries are re-added at the back; counting down from Count only
                ' fixes the number of passes.
                For i As Integer = CacheItemList.Count To 1 Step -1
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Sorted by expiry, latest first, so when several live entries match the same
                ' JobID the one expiring last is returned.
                For Each item As CacheItem In (From c In CacheItemList Order By c.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                            cacheRow = item
                            Exit For
                        End If
                    ElseIf GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                        cacheRow = item
                        Exit For
                    End If
                Next

                'If the cacheRow is empty, then we need to go call the DB & add it.
                If cacheRow.MasterData Is Nothing Then

                    ' The load time in ticks becomes the entry's id, which is what CacheExists
                    ' looks up.
                    cacheRow.CacheItemID = Date.Now.Ticks
                    cacheRow.ProcName = "usp_GetJob"
                    cacheRow.RootName = "Job"
                    cacheRow.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, expiry minutes and row cap are read per procedure from
                    ' RENNONOR.DataLayer, keyed by the DBProcData value.
                    cacheRow.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJob)
                    cacheRow.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJob)
                    cacheRow.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJob)

                    Dim conn As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable()

                    Dim timeStarted As Long = Date.Now.Ticks
                    ' The item records its parameters before the query runs, so they are already
                    ' set if the call fails.
                    cacheRow.Parameters = cacheRow.SQLParameters

                    Try

                        ' Shown only when the database is hit; a cache hit still goes through the
                        ' outer Finally that hides it.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        cmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheRow.QueryTimeout,
                            .CommandText = cacheRow.ProcName
                            }

                        cmd.Parameters.AddRange(cacheRow.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        ' BeginLoadData pauses notifications, index upkeep and constraint checks
                        ' while Fill adds rows; EndLoadData turns them back on.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        'Handle MaxRows
                        Dim rowCnt As Integer = dt.Rows.Count
                        ' A missing MaxRows gives Nothing, which GetValueOrDefault reads as False.
                        ' With MaxRows 500 and 620 rows returned, the flag is set and only the
                        ' first 500 rows are kept.
                        Dim tmp As Boolean? = If(cacheRow.MaxRows Is Nothing, Nothing, rowCnt > cacheRow.MaxRows)
                        If tmp.GetValueOrDefault Then
                            cacheRow.IsMaxRows = True
                            dt = (From r In dt Take cacheRow.MaxRows.Value).CopyToDataTable
                        End If

                        ' The item is cached only after Fill and trimming succeed; an exception
                        ' before this point leaves CacheItemList unchanged.
                        cacheRow.MasterData = dt
                        CacheItemList.Add(cacheRow)

                        cacheRow.Finalise(errMessage, timeStarted)

                    Catch sqlEx As SqlClient.SqlException
                        ' A SqlException goes in the fifth argument slot and any other exception
                        ' in the fourth; errMessage is still Nothing in each call.
                        cacheRow.Finalise(errMessage, timeStarted, , , sqlEx)
                    Catch ex As Exception
                        cacheRow.Finalise(errMessage, timeStarted, , ex)
                    Finally
                        ' Connection and adapter are released whether the fill succeeded or
                        ' failed.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed load returns here, so HandleDALIsMaxRows is never raised for it.
                    If Not cacheRow.Success Then Return cacheRow

                End If

                ' Also raised on cache hits, since IsMaxRows stays set on the stored item.
                If cacheRow.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheRow)
                End If

                Return cacheRow

            Finally
                ' Runs on every exit, including cache hits and the early return after a failed
                ' load.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region "Save"
        ''' <summary>
        ''' Passes every column as its own parameter and returns a ProcResult whose ReturnValue is
        ''' the JobID that usp_SaveJob leaves in its InputOutput parameter.
        ''' </summary>
        Public Function Save(ByVal AdditionalNotes As String, ByVal BuildTypeID As Integer?, ByVal CabTypeID As Integer?, ByVal ChassisColour As String, ByVal ChassisNo As String, ByVal ClientContactID As Integer?, ByVal ClientID As Integer?, ByVal EndClientID As Integer?, ByVal FileLocation As String, ByVal GVW As Decimal?, ByVal HeightDimensionTypeID As Integer?, ByVal IsNextJobBatch As Boolean, ByVal IsReadyToPurchase As Boolean, ByVal IsVehicleOnSite As Boolean, ByVal JobByUID As Integer?, ByVal JobID As Integer?, ByVal JobPrice As Decimal?, ByVal LengthDimensionTypeID As Integer?, ByVal ManufacturerID As Integer?, ByVal NoOfAxles As Integer?, ByVal Notes As String, ByVal PORef As String, ByVal ProductionYear As Integer?, ByVal StartDate As Date?, ByVal TargetCompletionDate As Date?, ByVal VehicleHeight As Decimal?, ByVal VehicleLength As Decimal?, ByVal VehicleModelID As Integer?, ByVal VehicleWidth As Decimal?, ByVal WidthDimensionTypeID As Integer?) As ProcResult

            Dim p As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            Dim errMessage As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                p.Add(ParameterHelper.CreateParameter("AdditionalNotes", SqlDbType.VarChar, ParameterDirection.Input, AdditionalNotes))
                p.Add(ParameterHelper.CreateParameter("BuildTypeID", SqlDbType.Int, ParameterDirection.Input, BuildTypeID))
                p.Add(ParameterHelper.CreateParameter("CabTypeID", SqlDbType.Int, ParameterDirection.Input, CabTypeID))
                p.Add(ParameterHelper.CreateParameter("ChassisColour", SqlDbType.VarChar, ParameterDirection.Input, ChassisColour))
                p.Add(ParameterHelper.CreateParameter("ChassisNo", SqlDbType.VarChar, ParameterDirection.Input, ChassisNo))
                p.Add(ParameterHelper.CreateParameter("ClientContactID", SqlDbType.Int, ParameterDirection.Input, ClientContactID))
                p.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                p.Add(ParameterHelper.CreateParameter("EndClientID", SqlDbType.Int, ParameterDirection.Input, EndClientID))
                p.Add(ParameterHelper.CreateParameter("FileLocation", SqlDbType.VarChar, ParameterDirection.Input, FileLocation))
                p.Add(ParameterHelper.CreateParameter("GVW", SqlDbType.Decimal, ParameterDirection.Input, GVW))
                p.Add(ParameterHelper.CreateParameter("HeightDimensionTypeID", SqlDbType.Int, ParameterDirection.Input, HeightDimensionTypeID))
                p.Add(ParameterHelper.CreateParameter("IsNextJobBatch", SqlDbType.Bit, ParameterDirection.Input, IsNextJobBatch))
                p.Add(ParameterHelper.CreateParameter("IsReadyToPurchase", SqlDbType.Bit, ParameterDirection.Input, IsReadyToPurchase))
                p.Add(ParameterHelper.CreateParameter("IsVehicleOnSite", SqlDbType.Bit, ParameterDirection.Input, IsVehicleOnSite))
                p.Add(ParameterHelper.CreateParameter("JobByUID", SqlDbType.Int, ParameterDirection.Input, JobByUID))
                ' InputOutput: the caller's JobID, which may be Nothing, is sent in, and the
                ' procedure's value is read back after execution.
                p.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.InputOutput, JobID))
                p.Add(ParameterHelper.CreateParameter("JobPrice", SqlDbType.Money, ParameterDirection.Input, JobPrice))
                p.Add(ParameterHelper.CreateParameter("LengthDimensionTypeID", SqlDbType.Int, ParameterDirection.Input, LengthDimensionTypeID))
                p.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
                p.Add(ParameterHelper.CreateParameter("NoOfAxles", SqlDbType.Int, ParameterDirection.Input, NoOfAxles))
                p.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                p.Add(ParameterHelper.CreateParameter("PORef", SqlDbType.VarChar, ParameterDirection.Input, PORef))
                p.Add(ParameterHelper.CreateParameter("ProductionYear", SqlDbType.Int, ParameterDirection.Input, ProductionYear))
                p.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))
                p.Add(ParameterHelper.CreateParameter("TargetCompletionDate", SqlDbType.Date, ParameterDirection.Input, TargetCompletionDate))
                p.Add(ParameterHelper.CreateParameter("VehicleHeight", SqlDbType.Decimal, ParameterDirection.Input, VehicleHeight))
                p.Add(ParameterHelper.CreateParameter("VehicleLength", SqlDbType.Decimal, ParameterDirection.Input, VehicleLength))
                p.Add(ParameterHelper.CreateParameter("VehicleModelID", SqlDbType.Int, ParameterDirection.Input, VehicleModelID))
                p.Add(ParameterHelper.CreateParameter("VehicleWidth", SqlDbType.Decimal, ParameterDirection.Input, VehicleWidth))
                p.Add(ParameterHelper.CreateParameter("WidthDimensionTypeID", SqlDbType.Int, ParameterDirection.Input, WidthDimensionTypeID))

                ' Built before connecting so each failure path below can Finalise it.
                Dim result = New ProcResult With {
                    .ProcName = "usp_SaveJob",
                    .RootName = "Job",
                    .Parameters = p,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                ' Shown only after all parameters are built; the outer Finally hides it.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim timeStarted As Long = Date.Now.Ticks

                Try
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveJob),
                        .CommandText = result.ProcName
                        }

                    cmd.Parameters.AddRange(p.ToArray)

                    cmd.ExecuteNonQuery()

                    ' The lookup by "@JobID" relies on that prefixed parameter name. A DBNull
                    ' value throws into the general Catch, so the caller gets a failed ProcResult,
                    ' not an exception.
                    If cmd.Parameters("@JobID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for JobID")
                    Else
                        result.ReturnValue = cmd.Parameters("@JobID").Value
                    End If

                    result.Finalise(errMessage, timeStarted)

                Catch sqlEx As SqlClient.SqlException
                    result.Finalise(errMessage, timeStarted, , , sqlEx)
                Catch ex As Exception
                    result.Finalise(errMessage, timeStarted, , ex)
                Finally
                    ' Runs in Finally, so related caches are expired even when the save failed,
                    ' and before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region "Delete"
        ''' <summary>
        ''' Same flow as Save with a single input parameter and nothing read back;
        ''' ExpireDeleteRelatedCache runs in Finally whether or not the delete succeeded.
        ''' </summary>
        Public Function Delete(ByVal JobID As Integer?) As ProcResult

            Dim p As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            Dim errMessage As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                p.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

                Dim result = New ProcResult With {
                    .ProcName = "usp_DeleteJob",
                    .RootName = "Job",
                    .Parameters = p,
                    .ProcType = Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim timeStarted As Long = Date.Now.Ticks

                Try
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteJob),
                        .CommandText = result.ProcName
                        }

                    cmd.Parameters.AddRange(p.ToArray)

                    ' The affected-row count is not read, so deleting an id that matches nothing
                    ' still finalises as a success unless the procedure raises an error.
                    cmd.ExecuteNonQuery()

                    result.Finalise(errMessage, timeStarted)

                Catch sqlEx As SqlClient.SqlException
                    result.Finalise(errMessage, timeStarted, , , sqlEx)
                Catch ex As Exception
                    result.Finalise(errMessage, timeStarted, , ex)
                Finally
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

    End Class
End Namespace
