' Reads job options through usp_GetJobOption with the same in-memory caching as the report silo,
' and writes them through usp_SaveJobOption and usp_DeleteJobOption. Get sweeps out expired
' entries and reuses a live entry with the same JobID; otherwise it fetches, trims to the row
' limit and caches the result. Save and Delete never touch the cache list directly. Instead, each
' calls a CacheExpiry routine in its Finally block, so related cached reads are cleared whether or
' not the write succeeded. Every public call stamps the shared activity time, hides the hourglass
' on exit and opens and closes its own connection.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers
Imports System.Data

Namespace Silos.JobOption

Public Class API

#Region " Constructors "

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Private fields "

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#End Region

    ''' <summary>
    ''' This is the default property. It is True only when exactly one cached entry has the given
    ''' CacheItemID, the tick value assigned by Get on a fresh fetch.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim predicate = Function(item As CacheItem) item.CacheItemID = id
            Return CacheItemList.Where(predicate).Count = 1
        End Get
    End Property


    Public Function [Get](
        Optional JobID as integer? = nothing
        ) As CacheItem

        ' Its MasterData stays Nothing unless a cached entry replaces it, which is the cache-miss
        ' test below.
        Dim returnItem As CacheItem = New CacheItem(JobID)

        Dim generalErrorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' The count is captured before the loop, so items put back during the sweep are not
            ' visited twice. The loop stops early if TryTake finds nothing, for instance when
            ' another thread has emptied the list.
            Dim sweepCount As Integer = CacheItemList.Count
            Dim takenItem As CacheItem = Nothing
            For sweepIndex As Integer = 1 To sweepCount
                If Not CacheItemList.TryTake(takenItem) Then Exit For
                ' Only entries whose expiry is still in the future go back into the list.
                If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next

            ' Entries with the latest expiry are checked first, so the newest fetch for a JobID
            ' wins. Whether truncated or not, an entry is reused only on an exact JobID match.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                If cachedItem.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then
                        returnItem = cachedItem
                        Exit For
                    End If

                Else

                    If Not GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then Continue For
                    returnItem = cachedItem
                    Exit For

                End If

            Next

            ' On a cache miss, the per-procedure timeout, expiry minutes and row limit are read
            ' from the data layer before the fetch.
            If returnItem.MasterData Is Nothing Then

                returnItem.CacheItemID = Date.Now.Ticks
                returnItem.ProcName = "usp_GetJobOption"
                returnItem.RootName = "JobOption"
                returnItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                returnItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobOption)
                returnItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobOption)
                returnItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobOption)

                Dim conn As DAL.Framework.Connection = New DAL.Framework.Connection
                Dim cmdGET As SqlCommand
                Dim sqlDataAdapter As SqlDataAdapter = New SqlDataAdapter
                Dim masterDataTable As DataTable = New DataTable
                Dim startTime As Long = Date.Now.Ticks
                ' The list kept here and the one given to the command come from separate reads of
                ' SQLParameters. They hold distinct SqlParameter objects, because a parameter may
                ' sit in only one collection.
                returnItem.Parameters = returnItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmdGET = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = returnItem.QueryTimeout,
                        .CommandText = returnItem.ProcName
                    }
                    cmdGET.Parameters.AddRange(returnItem.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = cmdGET

                    masterDataTable.BeginLoadData()
                    sqlDataAdapter.Fill(masterDataTable)
                    masterDataTable.EndLoadData()

                    ' For example, with MaxRows 200 and 250 rows returned, IsMaxRows is set and
                    ' the first 200 rows are copied into a new table.
                    If (masterDataTable.Rows.Count > returnItem.MaxRows) Then
                        returnItem.IsMaxRows = True
                        masterDataTable = masterDataTable.AsEnumerable().Take(returnItem.MaxRows).CopyToDataTable()
                    End If

                    returnItem.MasterData = masterDataTable
                    ' This is reached only after a successful fill, so failures are never cached.
                    CacheItemList.Add(returnItem)
                    returnItem.Finalise(generalErrorMessage, startTime)

                Catch ex As SqlException
                    returnItem.Finalise(generalErrorMessage, startTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    returnItem.Finalise(generalErrorMessage, startTime, Nothing, ex, Nothing)
                Finally
                    ' Runs on every outcome, closing the connection and releasing the adapter.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sqlDataAdapter.Dispose()
                End Try

                ' A failed fetch returns here, skipping the max-rows handler.
                If Not returnItem.Success Then
                    Return returnItem
                End If

            End If

            ' Fires for fresh and cached truncated results alike.
            If returnItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(returnItem)
            End If

            Return returnItem

        Finally
            ' Runs on every path, even when the show callback was never invoked on a cache hit.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#Region " Friend Properties "

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobOption"

#End Region

    '''<summary>
    '''usp_SaveJobOption
    '''</summary>
    Public Function Save(
        JobID as integer?,
        JobOptionID as integer?,
        Notes as string,
        PriceExcVAT as decimal?
    ) As DAL.Framework.ProcResult

        Dim params As List(Of SqlParameter) = New List(Of SqlParameter)

        Dim generalErrorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' JobOptionID is the only InputOutput parameter. The procedure writes the saved row's
            ' ID back into it, and that value is read after the call.
            params.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            params.Add(Helpers.ParameterHelper.CreateParameter("JobOptionID", SqlDbType.Int, ParameterDirection.InputOutput, JobOptionID))
            params.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            params.Add(Helpers.ParameterHelper.CreateParameter("PriceExcVAT", SqlDbType.Money, ParameterDirection.Input, PriceExcVAT))

            ' The procedure name, parameters and SAVE type are set before the connection opens, so
            ' a failed result still identifies the call.
            Dim returnItem As DAL.Framework.ProcResult = New DAL.Framework.ProcResult() With
            {
                .ProcName = "usp_SaveJobOption",
                .RootName = "JobOption",
                .Parameters = params,
                .ProcType = DAL.Constants.Enums.ProcType.SAVE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As DAL.Framework.Connection = New DAL.Framework.Connection()
            Dim cmdPOST As SqlCommand
            ' Ticks are taken before opening the connection, so the timing passed to Finalise
            ' covers connecting as well as executing.
            Dim startTime As Long = Date.Now.Ticks

            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                ' The timeout is looked up per procedure rather than taken from the cached-read
                ' settings.
                cmdPOST = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveJobOption),
                    .CommandText = returnItem.ProcName
                }

                cmdPOST.Parameters.AddRange(params.ToArray)

                ' No rows are read back. The only result is the output parameter.
                cmdPOST.ExecuteNonQuery()

                ' Get the return value if one has been returned
                If cmdPOST.Parameters("@JobOptionID").Value Is DBNull.Value Then Throw New Exception("No value was returned for JobOptionID")
                ' This is reached only when the output is not DBNull. The DBNull case throws just
                ' above, and the general Catch records it as a failed result, leaving ReturnValue
                ' unset.
                returnItem.ReturnValue = CType(cmdPOST.Parameters("@JobOptionID").Value, Integer?)

                returnItem.Finalise(generalErrorMessage, startTime)

            Catch ex As SqlException
                ' A SqlException and any other exception are passed to Finalise in different
                ' argument positions, so the two are recorded apart.
                returnItem.Finalise(generalErrorMessage, startTime, Nothing, Nothing, ex)
            Catch ex As Exception
                returnItem.Finalise(generalErrorMessage, startTime, Nothing, ex, Nothing)
            Finally
                ' Runs on success and failure alike, and before the connection closes, so cached
                ' reads of related data are cleared even when the save threw.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' The result is returned on every outcome. Callers must inspect it rather than expect
            ' an exception.
            Return returnItem

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    '''<summary>
    '''usp_DeleteJobOption
    '''</summary>
    Public Function Delete(
        JobOptionID as integer?
    ) As DAL.Framework.ProcResult

        Dim params As List(Of SqlParameter) = New List(Of SqlParameter)

        Dim generalErrorMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' Unlike Save, JobOptionID is Input only and nothing is read back. Success is judged
            ' only by ExecuteNonQuery not throwing.
            params.Add(Helpers.ParameterHelper.CreateParameter("JobOptionID", SqlDbType.Int, ParameterDirection.Input, JobOptionID))

            ' The DELETE type and procedure name are fixed before connecting, so a failure is
            ' still attributed to this procedure.
            Dim returnItem As DAL.Framework.ProcResult = New DAL.Framework.ProcResult() With
            {
                .ProcName = "usp_DeleteJobOption",
                .RootName = "JobOption",
                .Parameters = params,
                .ProcType = DAL.Constants.Enums.ProcType.DELETE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As DAL.Framework.Connection = New DAL.Framework.Connection()
            Dim cmdDELETE As SqlCommand
            Dim startTime As Long = Date.Now.Ticks

            Try
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                cmdDELETE = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteJobOption),
                    .CommandText = returnItem.ProcName
                }

                cmdDELETE.Parameters.AddRange(params.ToArray)

                ' Row counts returned by ExecuteNonQuery are ignored, so deleting an ID that
                ' matches nothing still counts as success if no error is raised.
                cmdDELETE.ExecuteNonQuery()

                returnItem.Finalise(generalErrorMessage, startTime)

            Catch ex As SqlException
                returnItem.Finalise(generalErrorMessage, startTime, Nothing, Nothing, ex)
            Catch ex As Exception
                returnItem.Finalise(generalErrorMessage, startTime, Nothing, ex, Nothing)
            Finally
                ' Related cache entries are expired on every outcome, just as Save does.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return returnItem

        Finally
            ' The hide callback runs even if an exception escaped before the show callback was
            ' reached.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
