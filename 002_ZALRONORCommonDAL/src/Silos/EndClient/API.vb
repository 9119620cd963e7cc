' Save and Delete call their EndClient stored procedures over a connection opened from the
' credentials given to the constructor. Each returns a ProcResult on which any caught error is
' recorded rather than thrown. The class is partial: the cache list declared here is the one Get
' reads, evicts from and adds to. Both writes run the related cache expiry in their Finally
' blocks, so cached data is dropped whether or not the procedure succeeded.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.EndClient

Partial Public Class API
#Region "Properties and Constructor"

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' BlockingCollection lets concurrent Get calls take and re-add items without extra locking.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "EndClient"

  ''' <summary>
  ''' Default property, so api(id) asks whether exactly one cached item has that ID; duplicate
  ''' matches give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region
  ''' <summary>
  ''' The ID is sent as InputOutput so the procedure can hand back the key it saved under, which
  ''' becomes ReturnValue.
  ''' </summary>
  Public Function Save(EndClientID As Integer?, EndClientName As String, IsActive As Boolean) As ProcResult
    'Fields
    Dim params As New List(Of SqlClient.SqlParameter)
    Dim cacheInfo As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      'Param Setup
      params.Add(Helpers.ParameterHelper.CreateParameter(Fields.ENDCLIENTID, SqlDbType.Int, ParameterDirection.InputOutput, EndClientID))
      params.Add(Helpers.ParameterHelper.CreateParameter(Fields.ENDCLIENTNAME, SqlDbType.VarChar, ParameterDirection.Input, EndClientName))
      params.Add(Helpers.ParameterHelper.CreateParameter(Fields.ISACTIVE, SqlDbType.Bit, ParameterDirection.Input, IsActive))

      Dim result As New ProcResult With {.ProcName = "usp_SaveEndClient", .RootName = "EndClient", .Parameters = params, .ProcType = Enums.ProcType.SAVE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

      'Execute
      RENNONOR.ShowDALHourGlass?.Invoke()

      Using dbConn As New Framework.Connection
        Dim dbCmd As SqlClient.SqlCommand

        Dim dbConnDuration As Long = DateTime.Now.Ticks
        Try

          'Server Call
          dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          dbCmd = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveEndClient), .CommandText = result.ProcName}
          dbCmd.Parameters.AddRange(params.ToArray())

          dbCmd.ExecuteNonQuery()

          ' The lookup name must match the name given to the first parameter. A DBNull key is
          ' turned into an exception so that it is recorded through the general Catch like any
          ' other failure.
          If dbCmd.Parameters("@EndClientID").Value Is DBNull.Value Then Throw New Exception("No value was returned for EndClientID")
          result.ReturnValue = CType(dbCmd.Parameters("@EndClientID").Value, Integer?)

          result.Finalise(cacheInfo, dbConnDuration)

        Catch ex As SqlClient.SqlException
          ' Errors are recorded on the result and not rethrown; callers must check it.
          result.Finalise(cacheInfo, dbConnDuration, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(cacheInfo, dbConnDuration, Nothing, ex, Nothing)
        Finally
          ' Runs in Finally, so even a failed save drops the related caches.
          CacheExpiry.ExpireSaveRelatedCache()
          dbConn.CloseConn()
        End Try
      End Using

      Return result

    Finally
      ' Always paired with the Show call, even when an exception escapes.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  ''' <summary>
  ''' The ID is input only; unlike Save, nothing is read back from the procedure.
  ''' </summary>
  Public Function Delete(EndClientID As Integer?) As ProcResult

    'Fields
    Dim params As New List(Of SqlClient.SqlParameter)
    Dim cacheInfo As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      'Param Setup
      params.Add(Helpers.ParameterHelper.CreateParameter(Fields.ENDCLIENTID, SqlDbType.Int, ParameterDirection.Input, EndClientID))

      Dim result As New ProcResult With {.ProcName = "usp_DeleteEndClient", .RootName = "EndClient", .Parameters = params, .ProcType = Enums.ProcType.DELETE, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

      'Execute
      RENNONOR.ShowDALHourGlass?.Invoke()

      Using dbConn As New Framework.Connection
        Dim dbCmd As SqlClient.SqlCommand

        Dim dbConnDuration As Long = DateTime.Now.Ticks
        Try

          'Server Call
          dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          dbCmd = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteEndClient), .CommandText = result.ProcName}
          dbCmd.Parameters.AddRange(params.ToArray())

          dbCmd.ExecuteNonQuery()

          result.Finalise(cacheInfo, dbConnDuration)

        Catch ex As SqlClient.SqlException
          result.Finalise(cacheInfo, dbConnDuration, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(cacheInfo, dbConnDuration, Nothing, ex, Nothing)
        Finally
          ' Runs in Finally, as in Save, whatever the outcome of the delete.
          CacheExpiry.ExpireDeleteRelatedCache()
          dbConn.CloseConn()
        End Try
      End Using

      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
