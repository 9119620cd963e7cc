' Runs the website-action notification process procedure and then clears a set of dependent
' in-memory caches. API holds the credentials and a StringBuilder that Proc_InfoMessage fills with
' SQL Server info messages while a command runs. Both Execute methods reset that buffer, open a
' connection, attach the handler and run the procedure with ExecuteNonQuery. They record the
' outcome through ProcResult.Finalise and return the collected messages in Information. In their
' Finally blocks they detach the handler, call CacheExpiry.ExpireProcessRelatedCache, and close
' and dispose the connection and command, so the caches are cleared whether the procedure
' succeeded or failed.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Text
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace Silos.Config_IsWebsiteActionNotification
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced with a new builder at the start of each Execute and filled by Proc_InfoMessage.
        ''' The finished builder is handed to that call's result.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_IsWebsiteActionNotification"

        ''' <summary>
        ''' True only when exactly one cached item carries this ID; zero or several matches give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Sends the flag as a single bit input parameter whose name comes from NameOf, so renaming
        ''' the argument also renames the SQL parameter. The flag defaults to False.
        ''' </summary>
        Public Function Execute(Optional ByVal IsWebsiteActionNotification As Boolean = False) As ProcResult
            Dim procParameterList As New List(Of SqlParameter)
            Dim lastSQLStatement As String = Nothing
            ' Stamped before any work starts, so it advances even when the call then fails.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                procParameterList.Add(ParameterHelper.CreateParameter(NameOf(IsWebsiteActionNotification), SqlDbType.Bit, ParameterDirection.Input, IsWebsiteActionNotification))
                Dim procResult = New ProcResult With {.ProcName = "usp_ProcessConfig_IsWebsiteActionNotification", .RootName = "Config_IsWebsiteActionNotification", .Parameters = procParameterList, .ProcType = Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
                If RENNONOR.ShowDALHourGlass IsNot Nothing Then
                    RENNONOR.ShowDALHourGlass.Invoke()
                End If
                Dim dbConn As New Connection
                Dim sqlComm As New SqlCommand
                Dim SQLStart As Long = Date.Now.Ticks
                Try
                    ' Created before the handler is attached, so Proc_InfoMessage always has a
                    ' builder to append to; if OpenConn throws, the result gets this empty
                    ' builder.
                    _infoMessage = New StringBuilder
                    dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    With sqlComm
                        .Connection = dbConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessConfig_IsWebsiteActionNotification)
                        .CommandText = procResult.ProcName
                        .Parameters.AddRange(procParameterList.ToArray)
                        ' Attached only after the connection is assigned, because .Connection is
                        ' Nothing until then. Messages raised during ExecuteNonQuery are appended
                        ' to _infoMessage.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
                        .ExecuteNonQuery()
                    End With
                    ' This is the success path. The two catch branches pass a SqlException as the
                    ' fifth argument and any other exception as the fourth, so Finalise can tell
                    ' database errors from other failures.
                    procResult.Finalise(lastSQLStatement, SQLStart)
                Catch ex As SqlException
                    procResult.Finalise(lastSQLStatement, SQLStart, Nothing, Nothing, ex)
                Catch ex As Exception
                    procResult.Finalise(lastSQLStatement, SQLStart, Nothing, ex)
                Finally
                    ' Set even on failure, so messages printed before an error are kept on the
                    ' result.
                    procResult.Information = _infoMessage
                    ' Connection is still Nothing when OpenConn threw before it was assigned, so
                    ' the handler is removed only if one was attached.
                    If sqlComm.Connection IsNot Nothing Then
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Sits in Finally, so the dependent caches are emptied even when the procedure
                    ' raised an error. It runs before the connection is closed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    dbConn.CloseConn()
                    dbConn.Dispose()
                    sqlComm.Dispose()
                End Try
                Return procResult
            Finally
                If RENNONOR.HideDALHourGlass IsNot Nothing Then
                    RENNONOR.HideDALHourGlass.Invoke()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Runs a differently named procedure with an empty parameter list. The steps otherwise
        ''' match the other Execute, except that the timeout is looked up with a literal numeric key
        ''' rather than an enum member.
        ''' </summary>
        Public Function Execute() As ProcResult
          Dim prm As New List(Of SqlParameter)  ' ALWAYS NEW LIST OF PARAMETERS (has to be unique)
          Dim outVal As String = Nothing

          'Performance
          RENNONOR.LastActivityDateTime = DateTime.Now

          Try
            Dim result As New ProcResult With {.ProcName = "usp_System_ProcessConfig_IsWebsiteActionNotification", .RootName = "Config_IsWebsiteActionNotification", .Parameters = prm, .ProcType = ZALRONOR.Common.DAL.Constants.Enums.ProcType.PROCESS, .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}

            'Performance
            RENNONOR.ShowDALHourGlass?.Invoke()

            'Execute
            Dim conn As New Connection
            Dim cmd As New SqlCommand

            Dim dtStart As Long = DateTime.Now.Ticks
            Try
              ' Get InfoMessage
              _infoMessage = New StringBuilder()
              conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
              cmd.Connection = conn.Conn
              cmd.CommandType = CommandType.StoredProcedure
              cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(13904)
              cmd.CommandText = result.ProcName
              cmd.Parameters.AddRange(prm.ToArray)

              AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

              ' Like the other overload, any messages the server sends during this call are
              ' collected into _infoMessage by the handler attached just above.
              cmd.ExecuteNonQuery()

              'Complete
              result.Finalise(outVal, dtStart, Nothing, Nothing, Nothing)

            Catch ex As SqlException
              result.Finalise(outVal, dtStart, Nothing, Nothing, ex)

            Catch ex As Exception
              result.Finalise(outVal, dtStart, Nothing, ex, Nothing)

            Finally
              ' Add infomessage
              result.Information = _infoMessage

              If cmd.Connection IsNot Nothing Then
                RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
              End If
              ' Cache clearing again happens on every path, before the connection is closed and
              ' the command disposed.
              CacheExpiry.ExpireProcessRelatedCache()
              If conn IsNot Nothing Then
                conn.CloseConn()
              End If
              conn.Dispose()
              cmd.Dispose()
            End Try
            Return result
          Finally
            'Performance
            RENNONOR.HideDALHourGlass?.Invoke()
          End Try

        End Function

        ''' <summary>
        ''' Handles the connection's InfoMessage event, through which SQL Server sends PRINT output
        ''' and low-severity messages. Each message becomes one line in _infoMessage.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class

    ''' <summary>
    ''' Clears the same caches in the same order as the shared cache-expiry step, with fully
    ''' qualified names. Both Execute methods call it after each procedure run.
    ''' </summary>
    Public Class CacheExpiry

      Public Shared Sub ExpireProcessRelatedCache()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' The flag is raised between the contact-log clears and stays True until other code resets
        ' it.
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
