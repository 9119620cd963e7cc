' Serves BuildType rows to callers from an in-memory cache filled by the usp_GetBuildType stored
' procedure, and writes changes through usp_SaveBuildType and usp_DeleteBuildType. Get first
' purges expired entries. It then reuses the newest cached table that can answer the IsActive
' request, and only on a miss opens a connection, fills a DataTable, caps it at MaxRows and stores
' it. Every cached or fresh table is handed out through ApplyLinq, which filters a copy rather
' than the stored table. Save and Delete run their procedures on a new connection and, whatever
' the outcome, clear this cache and dependent silo caches through CacheExpiry, so the next Get
' reads the database again.
Imports System.Collections.Concurrent
Imports System.Linq
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.BuildType
  Public Class API

    ''' <summary>
    ''' Server, database and login used to open a connection for every database call; set once at
    ''' construction.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Properties "

    ''' <summary>
    ''' Get purges, searches and appends to this collection, and CacheExpiry empties it; entries
    ''' leave only by the expiry purge in Get or by a clear.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "BuildType"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID; IDs come from DateTime.Now.Ticks at
    ''' fill time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count() = 1
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' IsActive is a Boolean, so omitting it (Nothing) means False, and ApplyLinq then returns all
    ''' rows unfiltered.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = Nothing) As CacheItem
      Dim myItem As New CacheItem(IsActive)
      Dim pErrorHandle As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now()
      Try
        Dim n As CacheItem

        ' Count is read once, and each pass takes one entry and re-adds it only if it has not
        ' expired, so afterwards only live entries remain; for example, three entries with one
        ' expired leave two.
        For i = 1 To CacheItemList.Count
          If CacheItemList.TryTake(n) AndAlso n.ExpiryDateTime > Date.Now Then CacheItemList.Add(n)
        Next

        ' Newest expiry comes first, so the most recently filled usable table wins.
        For Each match In (From CachedItem In CacheItemList Order By CachedItem.ExpiryDateTime Descending)
          ' A truncated table may lack rows that another filter needs, so it is reused only when
          ' GeneralHelpers.ExactMatch accepts its IsActive against the request.
          If match.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(match.IsActive, IsActive) Then Continue For
          ElseIf match.IsActive AndAlso Not match.IsActive = IsActive Then
            Continue For
          End If
          myItem = match
          Exit For
        Next

        ' MasterData is still Nothing only on the blank item from the constructor, which means no
        ' cached entry matched; every cached entry has MasterData set before it is added.
        If myItem.MasterData Is Nothing Then
          'Create the CacheItem
          With myItem
            ' The ticks become the ID that CacheExists looks up.
            .CacheItemID = DateTime.Now.Ticks
            .ProcName = "usp_GetBuildType"
            .RootName = "BuildType"
            .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
            .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBuildType)
            .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBuildType)
            .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBuildType)
          End With

          Dim myDB As New DAL.Framework.Connection  'connection pool minimises create/open/close
          Dim myCmd As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim processStart As Long = DateTime.Now.Ticks
          myItem.Parameters = myItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            myDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            myCmd = New SqlClient.SqlCommand With {.Connection = myDB.Conn, .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = myItem.QueryTimeout, .CommandText = myItem.ProcName}
            myCmd.Parameters.AddRange(myItem.SQLParameters.ToArray)
            da.SelectCommand = myCmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' MaxRows is nullable; when it is Nothing the comparison yields Nothing and the table
            ' is kept whole. With MaxRows 500 and 620 rows, the first 500 rows are kept and
            ' IsMaxRows is set.
            If dt.Rows.Count > myItem.MaxRows Then
              myItem.IsMaxRows = True : dt = dt.AsEnumerable.Take(myItem.MaxRows.Value).CopyToDataTable
            End If
            myItem.MasterData = dt

            ' This line is reached only if the fill did not throw, so failed reads are never
            ' cached.
            CacheItemList.Add(myItem)

            myItem.Finalise(pErrorHandle, processStart, Nothing, Nothing, Nothing)

          Catch myex As SqlClient.SqlException
            myItem.Finalise(pErrorHandle, processStart, Nothing, Nothing, myex)
          Catch ex As Exception
            myItem.Finalise(pErrorHandle, processStart, Nothing, ex, Nothing)
          Finally
            If myDB IsNot Nothing Then myDB.CloseConn()
            myDB.Dispose()
            da.Dispose()
          End Try
          ' A failed read is returned as it is, skipping the MaxRows handler and ApplyLinq;
          ' Success is whatever Finalise set.
          If myItem.Success = False Then Return myItem

        End If

        ' The handler fires for truncated tables taken from the cache as well as for fresh ones.
        If myItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(myItem)
        ' ApplyLinq builds a new item with a filtered or copied table, so callers never hold the
        ' cached DataTable itself.
        Return myItem.ApplyLinq(IsActive) 'handle the request

      Finally
        ' This also runs on cache hits, where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Public Function Save(BuildTypeID? As Integer, BuildTypeName As String, IsActive As Boolean) As ProcResult
      Dim myParams As New List(Of SqlClient.SqlParameter)
      Dim pErrorHandle As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now()
      Try
        ' The parameter is InputOutput so the procedure can send back the row's ID, which is read
        ' after execution.
        myParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("BuildTypeID", SqlDbType.Int, ParameterDirection.InputOutput, BuildTypeID))
        myParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("BuildTypeName", SqlDbType.VarChar, ParameterDirection.Input, BuildTypeName))
        myParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        Dim myResult As New ProcResult With {.ProcName = "usp_SaveBuildType", .RootName = "BuildType", .Parameters = myParams, .ProcType = Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim myDB As New DAL.Framework.Connection 'connection pool minimises create/open/close
        Dim myCmd As SqlClient.SqlCommand
        Dim processStart As Long = DateTime.Now.Ticks
        Try
          myDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          myCmd = New SqlClient.SqlCommand With {.Connection = myDB.Conn, .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveBuildType), .CommandText = myResult.ProcName}
          myCmd.Parameters.AddRange(myParams.ToArray)
          myCmd.ExecuteNonQuery()
          ' Throwing here sends the missing ID through the general catch, so the result is
          ' finalised as a failure.
          If myCmd.Parameters("@BuildTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for BuildTypeID")
          myResult.ReturnValue = DirectCast(myCmd.Parameters("@BuildTypeID").Value, Integer?)
          myResult.Finalise(pErrorHandle, processStart, Nothing, Nothing, Nothing)
        Catch myex As SqlClient.SqlException
          myResult.Finalise(pErrorHandle, processStart, Nothing, Nothing, myex)
        Catch ex As Exception
          myResult.Finalise(pErrorHandle, processStart, Nothing, ex, Nothing)
        Finally
          ' This runs even when the save failed, clearing this cache and dependent caches before
          ' the connection is closed.
          CacheExpiry.ExpireSaveRelatedCache() '******* Expire related items
          If myDB IsNot Nothing Then myDB.CloseConn()
          myDB.Dispose()
        End Try
        Return myResult
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Public Function Delete(BuildTypeID? As Integer) As ProcResult
      Dim myParams As New List(Of SqlClient.SqlParameter)
      Dim pErrorHandle As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now()
      Try
        ' The parameter is input only; no value is read back after the delete.
        myParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("BuildTypeID", SqlDbType.Int, ParameterDirection.Input, BuildTypeID))
        Dim myResult As New ProcResult With {.ProcName = "usp_DeleteBuildType", .RootName = "BuildType", .Parameters = myParams, .ProcType = Enums.ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim myDB As New DAL.Framework.Connection 'connection pool minimises create/open/close
        Dim myCmd As SqlClient.SqlCommand
        Dim processStart As Long = DateTime.Now.Ticks
        Try
          myDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          myCmd = New SqlClient.SqlCommand With {.Connection = myDB.Conn, .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteBuildType), .CommandText = myResult.ProcName}
          myCmd.Parameters.AddRange(myParams.ToArray)
          myCmd.ExecuteNonQuery()
          myResult.Finalise(pErrorHandle, processStart, Nothing, Nothing, Nothing)
        Catch myex As SqlClient.SqlException
          myResult.Finalise(pErrorHandle, processStart, Nothing, Nothing, myex)
        Catch ex As Exception
          myResult.Finalise(pErrorHandle, processStart, Nothing, ex, Nothing)
        Finally
          ' As in Save, the caches are cleared whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache() '******* Expire related items
          If myDB IsNot Nothing Then myDB.CloseConn()
          myDB.Dispose()
        End Try
        Return myResult
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

#End Region

  End Class

End Namespace
