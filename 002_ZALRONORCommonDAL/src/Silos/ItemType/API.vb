Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers

Namespace Silos.ItemType
    ''' <summary>
    ''' Item-type data access: cached reads through usp_GetItemType, and saves and deletes that
    ''' clear related caches.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' CacheExpiry clears this list through RENNONOR.DataLayer, so it must stay reachable from
        ''' outside the class.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ItemType"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; zero or several matches both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim cacheItemCount As Integer = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
                Return cacheItemCount = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns rows filtered by IsActive, from cache when possible, else from the database.
        ''' Database errors come back in the returned item's Finalise state, not as exceptions.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = False) As CacheItem
            Dim result As CacheItem
            'Create a CacheItem object to hold the result of the query against the database
            Dim targetCacheItem As New CacheItem(IsActive)
            Dim moduleName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                'Clean out any CacheItems that have expired
                For n = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                'Look for any non-expired cached items with a master row cache item that matches
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Newest items are checked first. A trimmed max-rows item is reused only when
                    ' ExactMatch holds for the requested IsActive.
                    If item.IsMaxRows Then
                        If item.IsActive.ExactMatch(IsActive) Then ' Find this max rows item and stop
                            targetCacheItem = item
                            Exit For
                        End If
                    ElseIf item.IsActive AndAlso Not item.IsActive = IsActive Then
                        Continue For
                    Else
                        targetCacheItem = item
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no cached item was chosen, so the database
                ' is queried.
                If targetCacheItem.MasterData Is Nothing Then
                    ' Current ticks give the new entry the ID that CacheExists looks up.
                    targetCacheItem.CacheItemID = DateTime.Now.Ticks
                    targetCacheItem.ProcName = "usp_GetItemType"
                    targetCacheItem.RootName = "ItemType"
                    targetCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    ' The same key selects the timeout, expiry and row limit for this query.
                    targetCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetItemType)
                    targetCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetItemType)
                    targetCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetItemType)

                    Dim cn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim targetTable As New DataTable
                    Dim startDateTime As Long = DateTime.Now.Ticks
                    targetCacheItem.Parameters = targetCacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        cmd = New SqlCommand
                        cmd.Connection = cn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = targetCacheItem.QueryTimeout
                        cmd.CommandText = targetCacheItem.ProcName
                        ' SQLParameters builds fresh SqlParameter objects on every read, separate
                        ' from those stored in Parameters.
                        cmd.Parameters.AddRange(targetCacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        'Run the fill of the table so that we may efficiently load the table
                        targetTable.BeginLoadData()
                        da.Fill(targetTable)
                        targetTable.EndLoadData()

                        'Look to see if we have exceeded the maximum number of rows that should be 
                        'returned for this query and if so log it and trim the results to the max rows.
                        Dim totalRows As Integer = targetTable.Rows.Count
                        ' With MaxRows 500 and 620 rows returned, the first 500 are kept and
                        ' IsMaxRows is set. Exactly 500 rows is not flagged. If MaxRows is 0, the
                        ' empty result makes CopyToDataTable throw, and the general Catch records
                        ' it.
                        If totalRows > targetCacheItem.MaxRows Then
                            targetCacheItem.IsMaxRows = True
                            targetTable = targetTable.AsEnumerable.Take(targetCacheItem.MaxRows).CopyToDataTable
                        End If

                        'Set the table to the cacheItem and add the cache ID to the collection
                        targetCacheItem.MasterData = targetTable
                        ' Only a successful load is cached, so after a failure the next call
                        ' queries again.
                        CacheItemList.Add(targetCacheItem)

                        'Update the finalise flag on the cache item to indicate success and record the logging info
                        targetCacheItem.Finalise(moduleName, startDateTime)
                    Catch ex As SqlException
                        targetCacheItem.Finalise(moduleName, startDateTime, , , ex)
                    Catch ex As Exception
                        targetCacheItem.Finalise(moduleName, startDateTime, , ex)
                    Finally
                        cn?.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed item is returned unfiltered with its error state, skipping the
                    ' max-rows handler and ApplyLinq. Exit Try still runs the Finally that hides
                    ' the hourglass.
                    If Not targetCacheItem.Success Then
                        result = targetCacheItem
                        Exit Try
                    End If
                End If

                ' Raised for cache hits as well as fresh loads, whenever the chosen data was
                ' trimmed.
                If targetCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(targetCacheItem)
                End If
                ' Callers get a new table, so changes to the result never touch the cached
                ' MasterData.
                result = targetCacheItem.ApplyLinq(IsActive)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
            Return result
        End Function


        ''' <summary>
        ''' Runs usp_SaveItemType and returns the saved ID in ReturnValue. Errors are captured in
        ''' the ProcResult, not thrown.
        ''' </summary>
        Public Function Save(ByVal IsActive As Boolean, ByVal ItemTypeID As Integer?, ByVal ItemTypeName As String, ByVal SortOrder As Integer?) As ProcResult
            Dim moduleName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                Dim paramList As New List(Of SqlParameter)
                'Add the parameters that were passed into this function to the SQLParameter list 
                paramList.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                ' InputOutput so the procedure can return the ID it saved under; the value is read
                ' back after ExecuteNonQuery.
                paramList.Add(ParameterHelper.CreateParameter("ItemTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ItemTypeID))
                paramList.Add(ParameterHelper.CreateParameter("ItemTypeName", SqlDbType.VarChar, ParameterDirection.Input, ItemTypeName))
                paramList.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))

                'Create the proc result object that will be used to store the output of this query 
                Dim result = New ProcResult With {.ProcName = "usp_SaveItemType", .RootName = "ItemType", .Parameters = paramList, .ProcType = DAL.Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim targetConnection As New Connection
                Dim sqlCmd As SqlCommand
                Dim startDateTime As Long = DateTime.Now.Ticks
                Try
                    targetConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlCmd = New SqlCommand()
                    sqlCmd.Connection = targetConnection.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    ' Saves use their own timeout key, separate from the read query's key.
                    sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveItemType)
                    sqlCmd.CommandText = result.ProcName
                    sqlCmd.Parameters.AddRange(paramList.ToArray)
                    sqlCmd.ExecuteNonQuery()

                    'Pick up any output parameters and store them in the procResult object 
                    If sqlCmd.Parameters("@ItemTypeID").Value Is System.DBNull.Value Then
                        ' A DBNull ID counts as a failure. This exception is caught by the general
                        ' Catch below and recorded in the result.
                        Throw New Exception("No value was returned for ItemTypeID")
                    Else
                        result.ReturnValue = CType(sqlCmd.Parameters("@ItemTypeID").Value, Integer?)
                    End If

                    result.Finalise(moduleName, startDateTime)

                Catch ex As SqlException
                    'Capture the sql exception and make this available through the procResult object
                    'This allows you control over how sql errors should be dealt with in the UI 
                    result.Finalise(moduleName, startDateTime, , , ex)
                Catch ex As Exception
                    'Capture the normal exception and make this available through the procResult object
                    result.Finalise(moduleName, startDateTime, , ex)
                Finally
                    ' Runs in Finally, so related caches are cleared even when the save failed,
                    ' and before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    targetConnection?.CloseConn()
                    targetConnection.Dispose()
                End Try
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_DeleteItemType. Errors are captured in the returned ProcResult, and no value is
        ''' read back.
        ''' </summary>
        Public Function Delete(ByVal ItemTypeID As Integer?) As ProcResult
            Dim moduleName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                Dim paramList As New List(Of SqlParameter)
                'Add the parameters that were passed into this function to the SQLParameter list 
                paramList.Add(ParameterHelper.CreateParameter("ItemTypeID", SqlDbType.Int, ParameterDirection.Input, ItemTypeID))

                'Create the proc result object that will be used to store the output of this query 
                Dim result = New ProcResult With {.ProcName = "usp_DeleteItemType", .RootName = "ItemType", .Parameters = paramList, .ProcType = DAL.Constants.Enums.ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim targetConnection As New Connection
                Dim sqlCmd As SqlCommand
                Dim startDateTime As Long = DateTime.Now.Ticks
                Try
                    targetConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    sqlCmd = New SqlCommand()
                    sqlCmd.Connection = targetConnection.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteItemType)
                    sqlCmd.CommandText = result.ProcName
                    sqlCmd.Parameters.AddRange(paramList.ToArray)
                    sqlCmd.ExecuteNonQuery()
                    result.Finalise(moduleName, startDateTime)

                Catch ex As SqlException
                    'Capture the sql exception and make this available through the procResult object
                    'This allows you control over how sql errors should be dealt with in the UI 
                    result.Finalise(moduleName, startDateTime, , , ex)
                Catch ex As Exception
                    'Capture the normal exception and make this available through the procResult object
                    result.Finalise(moduleName, startDateTime, , ex)
                Finally
                    ' Related caches are cleared whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    targetConnection?.CloseConn()
                    targetConnection.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
