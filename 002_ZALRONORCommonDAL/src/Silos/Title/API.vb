' Serves contact titles through a per-instance cache and writes them back through save and delete
' procedures, each of which opens and closes its own connection. Get first drops expired cache
' entries and then looks for a reusable one, newest expiry first. Only on a miss does it run
' usp_GetTitle, cap the rows at MaxRows and cache the new entry. Save and Delete return a
' ProcResult and run the matching CacheExpiry routine whether or not the procedure succeeds. All
' three stamp the last activity time and hide the DAL hourglass when done.
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Title
  ''' <summary>
  ''' Reads, saves and deletes contact titles. Reads are cached in CacheItemList, one entry per
  ''' IsActive filter, until each entry's expiry time.
  ''' </summary>
  Public Class API

    ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of loaded entries. Within this class, entries leave it only through the
    ''' expiry sweep at the start of Get.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Title"

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Returns the chosen or newly loaded entry passed through its ApplyLinq for the requested
    ''' IsActive. On a failed load it instead returns the unfiltered item carrying the error.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = False) As CacheItem

      Dim newCacheItem As New CacheItem(IsActive)
      Dim exceptionText As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Cycles through the collection once: each item is taken out and put back only if its
        ' expiry is still ahead, so expired entries drop out.
        For n = 1 To Me.CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If Me.CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(expiredItem)
        Next

        ' Entries with later expiry are tried first. A capped entry (IsMaxRows) is reused only for
        ' the same IsActive, because it lacks the rows past the cap. A complete entry is reused
        ' unless it was loaded with IsActive True and False is requested. For example, a complete
        ' entry loaded with False serves both Get(True) and Get(False), while a complete entry
        ' loaded with True serves only Get(True).
        For Each existingCacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          If existingCacheItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(existingCacheItem.IsActive, IsActive) Then
              newCacheItem = existingCacheItem
              Exit For
            Else
              Continue For
            End If
          Else
            If existingCacheItem.IsActive AndAlso existingCacheItem.IsActive <> IsActive Then
              Continue For
            End If
          End If

          newCacheItem = existingCacheItem
          Exit For

        Next

        ' MasterData is still Nothing only when no entry was chosen, so this is the cache-miss
        ' path. The tick count gives the new entry its id for CacheExists.
        If newCacheItem.MasterData Is Nothing Then

          newCacheItem.CacheItemID = Date.Now.Ticks

          newCacheItem.ProcName = "usp_GetTitle"
          newCacheItem.RootName = "Title"

          ' The logging threshold, timeout, expiry and row cap all come from RENNONOR.DataLayer. The
          ' last three use the read procedure's settings.
          newCacheItem.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
          newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTitle)
          newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTitle)
          newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTitle)

          Dim connection As New Connection

          Dim dataAdapter As New Data.SqlClient.SqlDataAdapter
          Dim dataTable As New Data.DataTable
          Dim queryStartTime As Long = Date.Now.Ticks

          newCacheItem.Parameters = newCacheItem.SQLParameters

          Try

            ' Shown only when a database read happens, but the outer Finally hides it on every
            ' path, cache hits included.
            RENNONOR.ShowDALHourGlass?.Invoke()

            connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            Dim command = New Data.SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
            command.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
            dataAdapter.SelectCommand = command

            dataTable.BeginLoadData()
            dataAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and
            ' IsMaxRows is set. That flag limits later reuse and triggers HandleDALIsMaxRows.
            If dataTable.Rows.Count > newCacheItem.MaxRows Then
              newCacheItem.IsMaxRows = True
              dataTable = dataTable.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
            End If

            newCacheItem.MasterData = dataTable

            ' Only a fully loaded entry is cached. An exception while opening or filling skips
            ' this line, so the next Get tries the database again.
            Me.CacheItemList.Add(newCacheItem)

            newCacheItem.Finalise(exceptionText, queryStartTime)

          Catch sqlException As SqlClient.SqlException
            newCacheItem.Finalise(exceptionText, queryStartTime, , , sqlException)
          Catch exception As Exception
            newCacheItem.Finalise(exceptionText, queryStartTime, , exception, )
          Finally
            If connection IsNot Nothing Then
              connection.CloseConn()
            End If
            connection.Dispose()
            dataAdapter.Dispose()
          End Try

          ' A failed load returns without filtering and without the max-rows callback.
          If Not newCacheItem.Success Then
            Return newCacheItem
          End If

        End If

        ' Raised for reused capped entries as well as newly loaded ones.
        If newCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)

        Return newCacheItem.ApplyLinq(IsActive)

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' TitleID is InputOutput: the value the procedure leaves in it becomes ReturnValue, and a null
    ''' output is turned into a caught failure.
    ''' </summary>
    Public Function Save(IsActive As Boolean, TitleID As Integer?, TitleName As String) As ProcResult

      Dim paramList As New List(Of Data.SqlClient.SqlParameter)
      Dim exceptionText As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        paramList.Add(ParameterHelper.CreateParameter("IsActive", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsActive))
        paramList.Add(ParameterHelper.CreateParameter("TitleID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, TitleID))
        paramList.Add(ParameterHelper.CreateParameter("TitleName", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, TitleName))

        Dim procResult As New ProcResult With {.ProcName = "usp_SaveTitle", .RootName = "Title", .Parameters = paramList, .ProcType = ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim connection As New Connection

        Dim queryStartTime As Long = Date.Now.Ticks

        Try

          connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          ' Save, Get and Delete each use their own procedure's timeout.
          Dim command = New Data.SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTitle), .CommandText = procResult.ProcName}
          command.Parameters.AddRange(paramList.ToArray)

          command.ExecuteNonQuery()

          If command.Parameters("@TitleID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TitleID")
          End If
          procResult.ReturnValue = DirectCast(command.Parameters("@TitleID").Value, Integer?)

          procResult.Finalise(exceptionText, queryStartTime)

        Catch sqlException As SqlClient.SqlException
          procResult.Finalise(exceptionText, queryStartTime, , , sqlException)
        Catch exception As Exception
          procResult.Finalise(exceptionText, queryStartTime, , exception, )
        Finally
          ' Runs whether or not the save succeeded, and before the connection is closed.
          CacheExpiry.ExpireSaveRelatedCache()
          If connection IsNot Nothing Then
            connection.CloseConn()
          End If
          connection.Dispose()
        End Try

        Return procResult

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Returns a ProcResult with no ReturnValue set; Finalise records either success or the caught
    ''' exception.
    ''' </summary>
    Public Function Delete(TitleID As Integer?) As ProcResult

      Dim paramList As New List(Of Data.SqlClient.SqlParameter)
      Dim exceptionText As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        paramList.Add(ParameterHelper.CreateParameter("TitleID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TitleID))

        Dim procResult As New ProcResult With {.ProcName = "usp_DeleteTitle", .RootName = "Title", .Parameters = paramList, .ProcType = ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim connection As New Connection

        Dim queryStartTime As Long = Date.Now.Ticks

        Try

          connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          Dim command = New Data.SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTitle), .CommandText = procResult.ProcName}
          command.Parameters.AddRange(paramList.ToArray)

          command.ExecuteNonQuery()

          procResult.Finalise(exceptionText, queryStartTime)

        Catch sqlException As SqlClient.SqlException
          procResult.Finalise(exceptionText, queryStartTime, , , sqlException)
        Catch exception As Exception
          procResult.Finalise(exceptionText, queryStartTime, , exception, )
        Finally
          ' Runs even when the delete failed.
          CacheExpiry.ExpireDeleteRelatedCache()
          If connection IsNot Nothing Then
            connection.CloseConn()
          End If
          connection.Dispose()
        End Try

        Return procResult

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' True only when exactly one entry has the id, so no match or a duplicate gives False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From c In Me.CacheItemList Where c.CacheItemID = id).Count = 1
      End Get
    End Property

  End Class
End Namespace
