' Reads, saves and deletes VAT types through stored procedures, and keeps read results in a cache
' of CacheItem objects. Get first drops expired items from CacheItemList. It then reuses the
' newest item whose IsActive setting can serve the request, and queries usp_GetVATType only when
' none fits. The fetched table is cached unfiltered, and callers receive a filtered copy from
' ApplyLinq. Save and Delete run their procedures on a fresh connection and then clear the VAT
' type and VAT rate caches through CacheExpiry, whether or not the call succeeded. Get, Save and
' Delete each record RENNONOR.LastActivityDateTime and end by invoking the HideDALHourGlass
' callback.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.VATType
    Public Class API
        ''' <summary>
        ''' Server, database and login handed to every OpenConn call made by this instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Get drops expired items from this list and adds freshly loaded ones; BlockingCollection
        ''' lets items be taken and re-added while other threads use the cache.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()

        Friend Property CacheName As String = "VATType"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item carries that ID, so a missing ID and a duplicated
        ''' one both give False; expired items still count until Get removes them.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' IsActive True asks for active rows only; False asks for all rows.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = False) As CacheItem
            Dim result = New CacheItem(IsActive)
            Dim ErrorMessage As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' The upper bound is read once, so each item present at the start is taken once
                ' and put back at the end only if it has not expired; three items with one expired
                ' leave two; a failed TryTake adds nothing because AndAlso short-circuits.
                For n = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Check Cache exists
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A capped item holds only the first MaxRows rows, so it is reused only when
                    ' GeneralHelpers.ExactMatch accepts its IsActive against the request.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
                            result = item
                            Exit For
                        End If
                    Else
                        ' A complete item loaded with IsActive False holds every row and can serve
                        ' either request, since ApplyLinq filters later; one loaded with IsActive
                        ' True is skipped for an all-rows request because its inactive rows are
                        ' missing.
                        If item.IsActive AndAlso item.IsActive <> IsActive Then
                            Continue For
                        Else
                            result = item
                            Exit For
                        End If
                    End If
                Next

                ' Get data if data is old or non-existent
                If result.MasterData Is Nothing Then
                    ' The tick count at load time becomes the item's ID.
                    result.CacheItemID = Date.Now.Ticks
                    result.ProcName = "usp_GetVATType"
                    result.RootName = "VATType"
                    result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' Timeout, cache expiry and row cap are looked up from per-procedure settings
                    ' under the usp_GetVATType entry.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVATType)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVATType)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVATType)

                    Dim conn = New Framework.Connection
                    Dim comm As SqlCommand
                    Dim da = New SqlDataAdapter()
                    Dim dt = New DataTable()
                    Dim starttime = Date.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on each read, so the list
                    ' stored here and the one added to the command below are separate instances.
                    result.Parameters = result.SQLParameters
                    Try
                        ' The hourglass is shown only when the database is hit, but the outer
                        ' Finally hides it on every path, cache hits included.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        comm = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }
                        comm.Parameters.AddRange(result.SQLParameters.ToArray())

                        da.SelectCommand = comm
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' during Fill; EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' MaxRows is nullable, so with no cap the comparison yields Nothing and
                        ' GetValueOrDefault makes it False; 500 rows against a cap of 200 keeps
                        ' the first 200 and marks the item capped.
                        If (dt.Rows.Count > result.MaxRows).GetValueOrDefault() Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable()
                        End If

                        result.MasterData = dt
                        ' The unfiltered table is what gets cached; callers receive a copy from
                        ' ApplyLinq, so their changes do not reach the cache.
                        CacheItemList.Add(result)

                        result.Finalise(ErrorMessage, starttime, Nothing, Nothing, Nothing)
                    Catch ex1 As SqlException
                        ' SqlException and other exceptions go to different Finalise argument
                        ' positions.
                        result.Finalise(ErrorMessage, starttime, Nothing, Nothing, ex1)
                    Catch ex2 As Exception
                        result.Finalise(ErrorMessage, starttime, Nothing, ex2, Nothing)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' On failure the result returns without filtering or the max-rows callback;
                    ' its MasterData stays Nothing if the failure came before it was set.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                If result.IsMaxRows Then
                    ' Lets the application react when the returned data was cut to MaxRows,
                    ' whether freshly loaded or taken from the cache.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' The copy takes the caller's IsActive, so an all-rows cache item can answer an
                ' active-only request.
                Return result.ApplyLinq(IsActive)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_SaveVATType; VATTypeID is sent in and read back into ReturnValue, and database
        ''' errors are caught and passed to Finalise.
        ''' </summary>
        Public Function Save(IsActive As Boolean, SortOrder As Integer?, VATTypeID As Integer?, VATTypeName As String) As ProcResult
            Dim Params = New List(Of SqlParameter)
            Dim errorMessage As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                Params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                Params.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))
                ' InputOutput lets the procedure write the saved row's ID back, which is read
                ' after ExecuteNonQuery.
                Params.Add(ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.InputOutput, VATTypeID))
                Params.Add(ParameterHelper.CreateParameter("VATTypeName", SqlDbType.VarChar, ParameterDirection.Input, VATTypeName))

                Dim result = New ProcResult With {
                     .ProcName = "usp_SaveVATType",
                     .RootName = "VATType",
                     .Parameters = Params,
                     .ProcType = Enums.ProcType.SAVE,
                     .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                 }

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn = New Framework.Connection
                Dim comm As SqlCommand
                Dim starttime = Date.Now.Ticks
                Try
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    comm = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveVATType),
                        .CommandText = result.ProcName
                    }
                    comm.Parameters.AddRange(Params.ToArray())
                    comm.ExecuteNonQuery()

                    ' The lookup by "@VATTypeID" relies on the name CreateParameter gave the
                    ' parameter; a DBNull value raises an exception that the general Catch hands
                    ' to Finalise, so the caller gets a failed result rather than an exception.
                    If comm.Parameters("@VATTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for VATTypeID")
                    result.ReturnValue = CType(comm.Parameters("@VATTypeID").Value, Integer?)

                    result.Finalise(errorMessage, starttime, Nothing, Nothing, Nothing)
                Catch ex1 As SqlException
                    result.Finalise(errorMessage, starttime, Nothing, Nothing, ex1)
                Catch ex2 As Exception
                    result.Finalise(errorMessage, starttime, Nothing, ex2, Nothing)
                Finally
                    ' Runs on success and failure alike, so the next Get for VAT types or VAT
                    ' rates reloads from the database.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_DeleteVATType for one ID; database errors are caught and passed to Finalise.
        ''' </summary>
        Public Function Delete(VATTypeID As Integer?) As ProcResult
            Dim Params = New List(Of SqlParameter)
            Dim errorMessage As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                Params.Add(ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.Input, VATTypeID))

                Dim result = New ProcResult With {
                     .ProcName = "usp_DeleteVATType",
                     .RootName = "VATType",
                     .Parameters = Params,
                     .ProcType = Enums.ProcType.DELETE,
                     .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                 }

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn = New Framework.Connection
                Dim comm As SqlCommand
                Dim starttime = Date.Now.Ticks
                Try
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    comm = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteVATType),
                        .CommandText = result.ProcName
                    }
                    comm.Parameters.AddRange(Params.ToArray())
                    comm.ExecuteNonQuery()

                    result.Finalise(errorMessage, starttime, Nothing, Nothing, Nothing)
                Catch ex1 As SqlException
                    result.Finalise(errorMessage, starttime, Nothing, Nothing, ex1)
                Catch ex2 As Exception
                    result.Finalise(errorMessage, starttime, Nothing, ex2, Nothing)
                Finally
                    ' As in Save, the caches are cleared even when the delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
