' Reads, saves and deletes product type records through stored procedures, and keeps read results
' in an in-memory cache that later reads reuse. Get first drops expired cache entries, then looks
' for a cached entry whose criteria cover the request, and calls the database only when none is
' found. Whatever data Get ends with is filtered by the request flags before it is returned. Save
' and Delete each run one procedure and then, whether or not it succeeded, empty the caches listed
' in CacheExpiry, including this class's own list. Every public method stamps
' RENNONOR.LastActivityDateTime and invokes the hide-hourglass callback on exit.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductType

    Public Class API

#Region " Properties "

        ''' <summary>
        ''' Captured once at construction and used to open a new connection on every call; no
        ''' connection is held between calls.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds Get's cached results. Entries are added after a fill, dropped by Get's maintenance
        ''' pass once expired, or emptied from outside by CacheExpiry; Friend visibility lets other
        ''' code in this assembly reach it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProductType"

#End Region

#Region " Constructors & Finalisers "

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Overloaded Operators "

        ''' <summary>
        ''' Returns True only when exactly one entry carries the given ID, so both no match and a
        ''' duplicate ID give False. IDs are the DateTime.Now.Ticks value taken when the entry was
        ''' fetched.
        ''' </summary>
        Default Public ReadOnly Property [CacheExists](ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' A False flag acts as "no criterion" in the cache lookup, so an entry fetched with both
        ''' flags False can serve any later request, and ApplyLinq narrows it afterwards.
        ''' </summary>
        Public Function [Get](Optional ByVal IsActive As Boolean = False, Optional ByVal IsNotProductSelection As Boolean = False) As CacheItem
            Dim result As New CacheItem(IsActive, IsNotProductSelection)
            Dim errorMessage As String = Nothing

            'Update the last activity datetime to prevent the application timing out
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'Perform cache maintenance before proceeding
                For i = 1 To CacheItemList.Count
                    ' Each pass takes one entry and adds it back only if it has not expired, so
                    ' after Count passes the expired entries are gone. Count is read once, when
                    ' the loop starts. If TryTake fails because another thread emptied the list,
                    ' item stays Nothing and AndAlso stops before its expiry is read.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Look to see if the results are already available in the cache
                For Each item In (From ci In CacheItemList
                                  Order By ci.ExpiryDateTime Descending)
                    'Look to see if a maxrows list for the parameters already exists
                    If item.IsMaxRows Then
                        ' A truncated entry holds only part of the rows, so it is reused only for
                        ' the exact same flag pair. Widening it to other criteria would hide rows
                        ' that were never fetched.
                        If GeneralHelpers.ExactMatch(item.IsActive, IsActive) _
                            AndAlso GeneralHelpers.ExactMatch(item.IsNotProductSelection, IsNotProductSelection) Then
                            result = item
                            Exit For
                        End If
                        ' A truncated entry with different flags is skipped, even when its flags
                        ' are False, so it never acts as a general fallback.
                        Continue For
                    End If

                    'Check that if the criteria is defined in the cache record, that it exactly matches the criteria in this request
                    If item.IsActive AndAlso item.IsActive <> IsActive Then Continue For
                    If item.IsNotProductSelection AndAlso item.IsNotProductSelection <> IsNotProductSelection Then Continue For

                    ' Example: a cached (False, False) entry serves a (True, False) request, and
                    ' ApplyLinq then keeps only the active rows. A (True, False) entry serves only
                    ' requests with IsActive True. Because of the descending sort, the entry with
                    ' the latest expiry wins.
                    result = item
                    Exit For
                Next

                'Look to see if it is already in the cache before refreshing the cache
                If result.MasterData Is Nothing Then
                    ' Reaching here means no usable cache entry was found. The new entry gets a
                    ' tick-based ID, and its timeout, expiry and row cap come from
                    ' RENNONOR.DataLayer settings for usp_GetProductType.
                    result.CacheItemID = DateTime.Now.Ticks
                    result.ProcName = "usp_GetProductType"
                    result.RootName = "ProductType"
                    result.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductType)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductType)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductType)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim t1 = DateTime.Now.Ticks

                    result.Parameters = result.SQLParameters
                    Try
                        'get the data
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' The connection is closed and disposed in Finally whether the fill
                        ' succeeds or throws.
                        conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraint checks while Fill loads the rows, then apply them once at the
                        ' end.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept. Exactly 500 rows is not flagged.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            'More rows are returned than are permitted - take only the permitted number
                            dt = (From dr In dt).Take(result.MaxRows).CopyToDataTable
                        End If

                        ' A non-Nothing MasterData is what marks an entry as filled, and the
                        ' lookup above relies on it to skip the database. The entry is added to
                        ' the cache before Finalise runs. If Fill or the connection throws, the
                        ' Add is never reached.
                        result.MasterData = dt

                        'Cache the dataset
                        CacheItemList.Add(result)

                        'Log any data retrieval issues
                        result.Finalise(errorMessage, t1)

                    Catch ex As SqlException
                        'Log the error
                        result.Finalise(errorMessage, t1, , , ex)
                    Catch ex As Exception
                        'Log the error
                        result.Finalise(errorMessage, t1, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    'Do not process any further if setting up the cache resulted in an error
                    If Not result.Success Then
                        ' On failure the result goes back without ApplyLinq and without the
                        ' max-rows callback.
                        Return result
                    End If

                End If

                'If there is more data than the maximum permitted number of rows,
                'let the application layer know
                If result.IsMaxRows Then
                    ' This callback also fires for cache hits, so the application is told on every
                    ' Get that returns a truncated entry.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                'Data exists in the cache - apply filters
                Return result.ApplyLinq(IsActive, IsNotProductSelection)
            Finally
                ' This runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Errors are not thrown to the caller. They are recorded on the returned ProcResult
        ''' through Finalise, and on success ReturnValue holds the ProductTypeID the procedure sent
        ''' back.
        ''' </summary>
        Public Function Save(ByVal HasProductOption As Boolean, ByVal IsActive As Boolean, ByVal ProductTypeID As System.Nullable(Of Integer), ByVal ProductTypeName As String) As ProcResult
            Dim sqlParams As New List(Of SqlParameter)
            Dim errorMessage As String = Nothing

            'Update the last activity datetime to prevent the application timing out
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                sqlParams.Add(ParameterHelper.CreateParameter("HasProductOption", SqlDbType.Bit, ParameterDirection.Input, HasProductOption))
                sqlParams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                ' This is the only InputOutput parameter, so the procedure can write the ID back.
                ' The code after ExecuteNonQuery requires that value to be non-null.
                sqlParams.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ProductTypeID))
                sqlParams.Add(ParameterHelper.CreateParameter("ProductTypeName", SqlDbType.VarChar, ParameterDirection.Input, ProductTypeName))

                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveProductType",
                    .RootName = "ProductType",
                    .Parameters = sqlParams,
                    .ProcType = Enums.ProcType.SAVE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                }

                ' The hourglass stays visible until the outer Finally, which runs after the inner
                ' Finally has expired the caches and closed the connection.
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim t1 = DateTime.Now.Ticks
                Try
                    'save the data
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductType),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(sqlParams.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A DBNull output is turned into an exception so the generic Catch records a
                    ' failure instead of storing Nothing. The lookup by "@ProductTypeID" expects
                    ' CreateParameter to have used that name; an unknown name makes the indexer
                    ' throw, and that lands in the same Catch.
                    If cmd.Parameters("@ProductTypeID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ProductTypeID")
                    Else
                        ' The Int parameter holds a boxed Integer, which DirectCast unboxes to
                        ' Integer?.
                        result.ReturnValue = DirectCast(cmd.Parameters("@ProductTypeID").Value, Integer?)
                    End If

                    result.Finalise(errorMessage, t1)

                Catch ex As SqlException
                    'Log the error
                    result.Finalise(errorMessage, t1, , , ex)

                Catch ex As Exception
                    'Log the error
                    result.Finalise(errorMessage, t1, , ex)

                Finally
                    'Expire affected cache items
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Clean up
                    conn?.CloseConn()
                    conn.Dispose()

                End Try

                ' By the time this returns, the related caches are already cleared even if the
                ' save failed, so the next Get in those silos reads from the database.
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' The ID is passed as a plain input and no output or row count is read; success is
        ''' whatever Finalise records.
        ''' </summary>
        Public Function Delete(ByVal ProductTypeID As System.Nullable(Of Integer)) As ProcResult
            Dim sqlParams As New List(Of SqlParameter)
            Dim errorMessage As String = Nothing

            'Update the last activity datetime to prevent the application timing out
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                sqlParams.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_DeleteProductType",
                    .RootName = "ProductType",
                    .Parameters = sqlParams,
                    .ProcType = Enums.ProcType.DELETE,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim t1 = DateTime.Now.Ticks
                Try
                    'delete the data
                    conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductType),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(sqlParams.ToArray)
                    cmd.ExecuteNonQuery()

                    'Log any data retrieval issues
                    result.Finalise(errorMessage, t1)

                Catch ex As SqlException
                    'Log the error
                    result.Finalise(errorMessage, t1, , , ex)
                Catch ex As Exception
                    'Log the error
                    result.Finalise(errorMessage, t1, , ex)

                Finally
                    'Expire affected cache items
                    CacheExpiry.ExpireDeleteRelatedCache()

                    'Clean up
                    conn?.CloseConn()
                    conn.Dispose()

                End Try

                ' As in Save, the caches are already cleared here whatever the outcome.
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
