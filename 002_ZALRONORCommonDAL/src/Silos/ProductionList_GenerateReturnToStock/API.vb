' Runs usp_ProcessProductionList_GenerateReturnToStock for an optional JobID and ProductionListID
' and returns a ProcResult. ProductionListID is sent as an InputOutput parameter. After the
' procedure runs, its value is copied into the result's ReturnValue, or Nothing when the database
' returned NULL. Server info messages are gathered into _infoMessage through Proc_InfoMessage and
' attached to the result. Each run ends by expiring related caches, closing the connection and
' hiding the hourglass, whether or not it failed.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductionList_GenerateReturnToStock
  Public Class API

    ''' <summary>
    ''' AppDBCredentials is required, specifying the database to be used by this instance of the class
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' For executing stored procedures we retain a reference to the stored procedure info messages so they are 
    ''' available if required. 
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProductionList_GenerateReturnToStock"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' Counts every match instead of stopping at the first, so two items sharing an ID make
        ' this False.
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Public Function Execute(Optional ByVal JobID As System.Nullable(Of Integer) = Nothing, Optional ByVal ProductionListID As System.Nullable(Of Integer) = Nothing) As ProcResult

      Dim sqlParameters As List(Of SqlParameter) = New List(Of SqlParameter)
      Dim errorDetails As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' Add the input parameters
        sqlParameters.Add(ParameterHelper.CreateParameter("JobID", Data.SqlDbType.Int, ParameterDirection.Input, JobID))

        ' Also includes out/inout parameters
        sqlParameters.Add(ParameterHelper.CreateParameter("ProductionListID", Data.SqlDbType.Int, ParameterDirection.InputOutput, ProductionListID))

        Dim result As ProcResult = New ProcResult() With {.ProcName = "usp_ProcessProductionList_GenerateReturnToStock", .RootName = "ProductionList_GenerateReturnToStock", .Parameters = sqlParameters, .ProcType = Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As Framework.Connection = New Framework.Connection()
        Dim cm As SqlCommand = New SqlCommand()
        ' Ticks are taken before connecting, so the duration passed to Finalise includes opening
        ' the connection.
        Dim startTicks As Long = Date.Now.Ticks

        Try
          _infoMessage = New StringBuilder()
          cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          cm.Connection = cn.Conn
          cm.CommandType = Data.CommandType.StoredProcedure
          cm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProductionList_GenerateReturnToStock)
          cm.CommandText = result.ProcName
          cm.Parameters.AddRange(sqlParameters.ToArray())
          AddHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cm.ExecuteNonQuery()

          ' Handle InputOutput parameters eg:
          If cm.Parameters("@ProductionListID").Value Is DBNull.Value Then
            result.ReturnValue = Nothing
          Else
            result.ReturnValue = DirectCast(cm.Parameters("@ProductionListID").Value, Integer?)
          End If

          result.Finalise(errorDetails, startTicks, Nothing, Nothing, Nothing)


        Catch ex As SqlException
          ' If the procedure throws, the output parameter is never read, so ReturnValue is not
          ' assigned on failure.
          result.Finalise(errorDetails, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(errorDetails, startTicks, Nothing, ex, Nothing)
        Finally
          result.Information = _infoMessage

          If cm.Connection IsNot Nothing Then
            RemoveHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Runs in Finally, so the caches expire even after a failed run.
          CacheExpiry.ExpireProcessRelatedCache()

          If cn IsNot Nothing Then cn.CloseConn()
          cn.Dispose()
          cm.Dispose()
        End Try

        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Appends each server message on its own line; _infoMessage is replaced at the start of each
    ''' Execute.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As System.Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class
End Namespace
