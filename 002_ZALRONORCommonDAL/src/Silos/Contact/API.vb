' Reads, saves and deletes contact records through stored procedures on SQL Server, and keeps the
' read results in an in-memory list of cached result sets. Get first drops expired entries, then
' looks for a cached set whose filters cover the request; only on a miss does it run the query,
' cap the rows and add the new set to the list. In both cases ApplyLinq then narrows the set to
' the requested filters. Save and Delete build their parameters, run their procedure on a new
' connection, record the outcome in a ProcResult and call the cache-expiry helper in their Finally
' blocks. Each public method stamps the last-activity time and hides the hourglass callback when
' it finishes, whatever the outcome.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Generic
Imports ZALRONOR.Common.Entities
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.Contact
    Public Class API
        ''' <summary>
        ''' Thread-safe store of cached result sets; by default it is backed by a queue, so TryTake
        ''' removes the oldest item and Add puts an item at the back, which the cleanup loop in Get
        ''' relies on.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Contact"
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Indexer, used as api(id): it is True only when exactly one cached item has this
        ''' CacheItemID, and False for zero or duplicate matches. The ids come from
        ''' DateTime.Now.Ticks, set when a set is fetched.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Each argument is a filter. fromCache starts as an empty item built from the request and
        ''' keeps a Nothing MasterData unless a cached set is found, which is how the miss path
        ''' below is chosen.
        ''' </summary>
        Public Function [Get](Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ContactID As Integer? = Nothing, Optional ByVal IsActive As Boolean = False, Optional ByVal SupplierID As Integer? = Nothing) As CacheItem
            Dim fromCache = New CacheItem(ClientID, ContactID, IsActive, SupplierID)
            Dim errorMessage As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Perform allowed cache cleanup whenever the data is accessed.
                ' This will remove expired cache items.
                For pass = 1 To CacheItemList.Count
                    ' Cleanup pass: each item is taken once and put back only if it has not
                    ' expired. The pass count is fixed from the starting Count, so items put back
                    ' are not visited again. Example: with 3 items of which 1 has expired, the
                    ' loop runs 3 passes and re-adds 2. If another thread empties the list first,
                    ' TryTake fails and the loop stops early.
                    Dim takenItem As CacheItem = Nothing
                    If Not CacheItemList.TryTake(takenItem) Then Exit For
                    If takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
                Next

                ' Sets that expire latest are checked first, and the first acceptable set is used.
                For Each cacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' A truncated set holds only part of the rows for its own filters, so it is
                    ' reused only when every filter matches exactly. A narrower request could need
                    ' rows that were cut off.
                    If cacheItem.IsMaxRows _
                    Then
                        If GeneralHelpers.ExactMatch(cacheItem.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(cacheItem.ContactID, ContactID) AndAlso GeneralHelpers.ExactMatch(cacheItem.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(cacheItem.SupplierID, SupplierID) Then
                            fromCache = cacheItem
                            Exit For
                        End If
                    Else
                        ' A complete set can serve any request that keeps the filters it was
                        ' fetched with. A filter the set lacks means its rows are a superset that
                        ' ApplyLinq narrows later. Example: a set fetched with no ClientID serves
                        ' a request for ClientID 5, while a set fetched with ClientID 5 is skipped
                        ' for ClientID 7 or for no ClientID.
                        If cacheItem.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cacheItem.ClientID, ClientID) Then
                            Continue For
                        End If
                        If cacheItem.ContactID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cacheItem.ContactID, ContactID) Then
                            Continue For
                        End If
                        ' A set fetched with IsActive True serves only requests with True, while a
                        ' set fetched with False serves both values.
                        If cacheItem.IsActive AndAlso Not cacheItem.IsActive = IsActive Then
                            Continue For
                        End If
                        If cacheItem.SupplierID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cacheItem.SupplierID, SupplierID) Then
                            Continue For
                        End If
                        fromCache = cacheItem
                        Exit For
                    End If

                Next

                If fromCache.MasterData Is Nothing Then

                    ' The tick count becomes the id that the CacheExists indexer searches for.
                    fromCache.CacheItemID = DateTime.Now.Ticks
                    fromCache.ProcName = "usp_GetContact"
                    fromCache.RootName = "Contact"

                    ' Timeout, expiry, and row cap are looked up for usp_GetContact, so each
                    ' fetched set carries its own settings.
                    fromCache.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    fromCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact)
                    fromCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact)
                    fromCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact)

                    Dim conn As New Connection
                    Dim sqlDA As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks = DateTime.Now.Ticks

                    fromCache.Parameters = fromCache.SQLParameters

                    Try

                        ' The hourglass is shown only when the database is hit, but the outer
                        ' Finally hides it on every call.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                        Dim cmd As New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = fromCache.QueryTimeout,
                            .CommandText = fromCache.ProcName
                        }
                        cmd.Parameters.AddRange(fromCache.SQLParameters.ToArray)

                        sqlDA.SelectCommand = cmd

                        ' Loading is bracketed with BeginLoadData and EndLoadData, which suspends
                        ' notifications and constraint checks while Fill adds the rows.
                        dt.BeginLoadData()
                        sqlDA.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount = dt.Rows.Count

                        ' Example: MaxRows 500 and 620 rows returned gives IsMaxRows True and
                        ' keeps the first 500 rows. If MaxRows is Nothing, the lifted comparison
                        ' gives Nothing, which If treats as False, so no rows are cut.
                        If rowCount > fromCache.MaxRows Then
                            fromCache.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(fromCache.MaxRows.Value).CopyToDataTable
                        End If

                        fromCache.MasterData = dt
                        ' The set is cached only after a fill that did not throw; a failed query
                        ' adds nothing to the list.
                        CacheItemList.Add(fromCache)

                        fromCache.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing)

                    Catch ex As SqlException
                        ' SQL errors and other errors go into different argument positions of
                        ' Finalise.
                        fromCache.Finalise(errorMessage, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        fromCache.Finalise(errorMessage, startTicks, Nothing, ex, Nothing)
                    Finally
                        ' The connection and adapter are closed and disposed on success and on
                        ' failure alike.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlDA.Dispose()
                    End Try

                    ' A failed fetch is returned as it is, without the max-rows callback and
                    ' without ApplyLinq.
                    If Not fromCache.Success Then
                        Return fromCache
                    End If
                End If

                ' The truncation callback fires for truncated sets on both the cached and the
                ' freshly fetched path.
                If fromCache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(fromCache)

                ' The request filters are applied to the chosen set, which may be broader than
                ' what was asked for.
                Return fromCache.ApplyLinq(ClientID, ContactID, IsActive, SupplierID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


        ''' <summary>
        ''' Each argument maps to one procedure parameter of the same name. ContactID is sent
        ''' InputOutput so that the procedure can hand back the saved contact's id.
        ''' </summary>
        Public Function Save(
            ByVal AddressID As Integer?, _
            ByVal ClientID As Integer?, _
            ByVal ContactID As Integer?, _
            ByVal Department As String, _
            ByVal EmailAddress As String, _
            ByVal FaxNo As String, _
            ByVal FirstName As String, _
            ByVal HomePhone As String, _
            ByVal IsActive As Boolean, _
            ByVal IsKeyContact As Boolean, _
            ByVal IsPurchaseOrderContact As Boolean, _
            ByVal LastName As String, _
            ByVal MobilePhone As String, _
            ByVal Notes As String, _
            ByVal OfficePhone As String, _
            ByVal Position As String, _
            ByVal SupplierID As Integer?, _
            ByVal TitleID As Integer?) As Framework.ProcResult

            Dim params As New List(Of SqlParameter)
            Dim errorMessage As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                params.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
                params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                params.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.InputOutput, ContactID))
                params.Add(ParameterHelper.CreateParameter("Department", SqlDbType.VarChar, ParameterDirection.Input, Department))
                params.Add(ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
                params.Add(ParameterHelper.CreateParameter("FaxNo", SqlDbType.VarChar, ParameterDirection.Input, FaxNo))
                params.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
                params.Add(ParameterHelper.CreateParameter("HomePhone", SqlDbType.VarChar, ParameterDirection.Input, HomePhone))
                params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                params.Add(ParameterHelper.CreateParameter("IsKeyContact", SqlDbType.Bit, ParameterDirection.Input, IsKeyContact))
                params.Add(ParameterHelper.CreateParameter("IsPurchaseOrderContact", SqlDbType.Bit, ParameterDirection.Input, IsPurchaseOrderContact))
                params.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
                params.Add(ParameterHelper.CreateParameter("MobilePhone", SqlDbType.VarChar, ParameterDirection.Input, MobilePhone))
                params.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                params.Add(ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
                params.Add(ParameterHelper.CreateParameter("Position", SqlDbType.VarChar, ParameterDirection.Input, Position))
                params.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                params.Add(ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.Input, TitleID))

                Dim procResult As New Framework.ProcResult With
                {
                .ProcName = "usp_SaveContact",
                .RootName = "Contact",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks = DateTime.Now.Ticks

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlCommand With {.Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveContact),
                        .CommandText = procResult.ProcName
                    }

                    cmd.Parameters.AddRange(params.ToArray)

                    cmd.ExecuteNonQuery()

                    ' A missing output id is thrown as an error and caught just below. The call
                    ' then ends as a failed ProcResult and the exception does not reach the
                    ' caller.
                    If cmd.Parameters("@ContactID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ContactID")
                    Else
                        ' The boxed Integer from the output parameter unboxes directly to
                        ' Integer?.
                        procResult.ReturnValue = DirectCast(cmd.Parameters("@ContactID").Value, Integer?)
                    End If

                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    procResult.Finalise(errorMessage, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Related cache is expired in Finally, so it runs even when the save fails and
                    ' before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                ' The result is returned whether the save succeeded or failed, so callers must
                ' inspect it.
                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
        ''' <summary>
        ''' Mirrors Save with a single input parameter and no output value, and it returns the
        ''' ProcResult for the caller to inspect.
        ''' </summary>
        Public Function Delete(ByVal ContactID As Integer?) As Framework.ProcResult

            Dim params As New List(Of SqlParameter)
            Dim errorMessage As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                params.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))

                Dim procResult As New Framework.ProcResult With
                {
                .ProcName = "usp_DeleteContact",
                .RootName = "Contact",
                .Parameters = params,
                .ProcType = Enums.ProcType.DELETE,
                .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks = DateTime.Now.Ticks

                Try

                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    cmd = New SqlCommand With {.Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteContact),
                        .CommandText = procResult.ProcName
                    }

                    cmd.Parameters.AddRange(params.ToArray)

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    procResult.Finalise(errorMessage, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Related cache is expired on every outcome of the delete, before the
                    ' connection is closed and disposed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class

End Namespace
