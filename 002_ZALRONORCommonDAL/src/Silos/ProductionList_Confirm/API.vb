' Runs the usp_ProcessProductionList_Confirm stored procedure for one optional ProductionListID
' and returns a ProcResult that describes the outcome. Execute opens a connection from the
' instance's credentials and collects server info messages into _infoMessage through
' Proc_InfoMessage. It then records success, or the exception it caught, on the result. Whatever
' the outcome, it clears the related caches through CacheExpiry, closes the connection and hides
' the hourglass.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.ProductionList_Confirm
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProductionList_Confirm"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID; no match, or two or more matches,
        ' gives False.
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    Public Function Execute(Optional ByVal ProductionListID As System.Nullable(Of Integer) = Nothing) As ProcResult
      Dim sqlParameters As List(Of SqlParameter) = New List(Of SqlParameter)
      Dim errorDetails As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        sqlParameters.Add(ParameterHelper.CreateParameter("ProductionListID", Data.SqlDbType.Int, ParameterDirection.Input, ProductionListID))
        Dim result As ProcResult = New ProcResult() With {.ProcName = "usp_ProcessProductionList_Confirm", .RootName = "ProductionList_Confirm", .Parameters = sqlParameters, .ProcType = Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        ' The hourglass callbacks run only when assigned. The outer Finally hides the hourglass
        ' even if an exception escapes the inner block.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As Framework.Connection = New Framework.Connection()
        Dim cm As SqlCommand = New SqlCommand()
        ' Timing starts before the connection opens, so the measured time includes connecting.
        Dim startTicks As Long = Date.Now.Ticks

        Try
          ' Reset on each call, so the result carries only this run's messages.
          _infoMessage = New StringBuilder()
          cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

          cm.Connection = cn.Conn
          cm.CommandType = Data.CommandType.StoredProcedure
          cm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProductionList_Confirm)
          cm.CommandText = result.ProcName
          cm.Parameters.AddRange(sqlParameters.ToArray())
          ' The handler is attached before ExecuteNonQuery because info messages arrive while the
          ' procedure runs.
          AddHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cm.ExecuteNonQuery()
          result.Finalise(errorDetails, startTicks, Nothing, Nothing, Nothing)

        Catch ex As SqlException
          result.Finalise(errorDetails, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(errorDetails, startTicks, Nothing, ex, Nothing)
        Finally
          result.Information = _infoMessage

          If cm.Connection IsNot Nothing Then
            RemoveHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Runs in Finally, so the caches are cleared even when the procedure fails.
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
    Private Sub Proc_InfoMessage(ByVal sender As System.Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class

End Namespace
