' Runs the stored procedure usp_System_ProcessConfig_ReSetIsDeploymentInProgress, which takes no
' parameters, and returns a ProcResult that records timing, errors and server messages. Execute
' builds the result and opens a Connection from the stored credentials. It routes the connection's
' InfoMessage events into a fresh StringBuilder and runs the procedure with ExecuteNonQuery. In
' every case the inner Finally attaches the messages, detaches the handler, clears the related
' data-layer caches through CacheExpiry, then closes and disposes both connection and command. The
' hourglass shown at the start is hidden in the outer Finally, even if building the result throws.
Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient

Namespace Silos.Config_ReSetIsDeploymentInProgress

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' Concurrent collection read by CacheExists; Execute neither fills nor clears it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config_ReSetIsDeploymentInProgress"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' Counts matching ids across the whole collection; the answer is True only for a count of
        ' exactly one, so duplicates read as absent.
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult
      ' Nothing is added to prm, so AddRange below adds an empty array and the procedure is called
      ' without arguments.
      Dim prm As New List(Of SqlParameter)  ' ALWAYS NEW LIST OF PARAMETERS (has to be unique)
      ' Stays Nothing for the whole call; no output parameter is declared, so there is nothing to
      ' read back.
      Dim outVal As String = Nothing

      'Performance
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ' ProcType PROCESS and the threshold from the data layer travel with the result into
        ' Finalise, which also gets the start ticks below.
        Dim result As New ProcResult With {.ProcName = "usp_System_ProcessConfig_ReSetIsDeploymentInProgress", .RootName = "Config_ReSetIsDeploymentInProgress", .Parameters = prm, .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

        'Performance
        RENNONOR.ShowDALHourGlass?.Invoke()

        'Execute
        Dim conn As New Connection
        Dim cmd As New SqlCommand

        ' Start stamp in 100-nanosecond ticks, taken before OpenConn so connecting counts toward
        ' the elapsed time; a 2-second run spans 20,000,000 ticks.
        Dim dtStart As Long = DateTime.Now.Ticks
        Try
          ' Get InfoMessage
          _infoMessage = New StringBuilder()
          ' The message builder is replaced just above, so result.Information never carries text
          ' from an earlier Execute on this instance.
          conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          ' The timeout is looked up per procedure through the data layer rather than left at the
          ' SqlCommand default of 30 seconds.
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_ReSetIsDeploymentInProgress)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(prm.ToArray)

          ' Subscribed after the connection is assigned; any message the server raises while the
          ' procedure runs is appended by Proc_InfoMessage.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          'Complete
          result.Finalise(outVal, dtStart, Nothing, Nothing, Nothing)

        Catch ex As SqlException
          ' The more specific SqlException is handled first, since a reversed order would let the
          ' general catch take it; Finalise receives it in the final argument.
          result.Finalise(outVal, dtStart, Nothing, Nothing, ex)

        Catch ex As Exception
          ' Any non-SQL failure, including one thrown by OpenConn, goes to Finalise in the fourth
          ' argument.
          result.Finalise(outVal, dtStart, Nothing, ex, Nothing)

        Finally
          ' Add infomessage
          result.Information = _infoMessage

          ' cmd.Connection stays Nothing if OpenConn threw, so this guard skips RemoveHandler in
          ' that case.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Cache clearing happens after failed runs as well as successful ones.
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          ' The command is disposed after the connection it used has been closed.
          cmd.Dispose()
        End Try
        ' Errors are reported only through the returned result; nothing is rethrown.
        Return result
      Finally
        'Performance
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      ' Appends one line per server message to the builder set up at the start of the current
      ' Execute.
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class


  Public Class CacheExpiry

    ''' <summary>
    ''' Clears the cached lists of the purchase order, quote, contact log, user, permission, config
    ''' and schedule silos and sets IsRefreshMenuCount to True.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
      ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
