' Runs a stored procedure that processes a DBUser_Verified record, sending DBUserID as an in/out
' value and WebUID as an input, and returns a ProcResult carrying timing, any error, server info
' messages and the DBUserID the procedure hands back. Execute builds the parameters, opens a
' Framework.Connection with the credentials given to the constructor, and wires Proc_InfoMessage
' to collect server messages into _infoMessage. It then runs the command and finalises the result
' whether it succeeded or failed. In every outcome it then calls
' CacheExpiry.ExpireProcessRelatedCache, which empties the cache lists of many data-layer silos
' and flags the menu count for refresh.
Imports System.Collections.Concurrent
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser_Verified

    Public Class API

        ''' <summary>
        ''' Set once by the constructor and read on every Execute call to open a new connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' One buffer per instance, replaced at the start of each execution, filled by
        ''' Proc_InfoMessage and handed to ProcResult.Information in the Finally block.
        ''' </summary>
        Private _infoMessage As StringBuilder

        'Cache related properties
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_Verified"

        ''' <summary>
        ''' Default property, so an instance can be indexed by id directly. It scans the whole list
        ''' and returns True only when exactly one item has that ID, so both zero matches and two
        ''' matches give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' Only stores the credentials; no connection is opened until Execute runs.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Processes a DBUser_Verified record.
        ''' </summary>
        Public Function Execute(Optional ByVal DBUserID As Nullable(Of Integer) = Nothing,
              Optional ByVal WebUID As Nullable(Of Integer) = Nothing                                                                                   ) As ProcResult
            Dim ProcResult As ProcResult

            'Create a Parameter List and intilaise as required
            Dim ParameterList = New List(Of SqlClient.SqlParameter)
            ' Stays Nothing and is passed unchanged to every Finalise call below.
            Dim Right4 As String = Nothing

            'Set last action date
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' This outer Try exists so that HideDALHourGlass always runs. Exceptions raised before
            ' the inner Try, such as in parameter creation, are not caught here and reach the
            ' caller.
            Try
                'Add parameters
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                'Create a Proc Result to pass back 
                ProcResult = New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_Verified", .RootName = "DBUser_Verified", .Parameters = ParameterList, .ProcType = Constants.Enums.ProcType.PROCESS}

                ' The null-conditional call does nothing when no handler is assigned; the matching
                ' hide call is in the outer Finally.
                RENNONOR.ShowDALHourGlass?.Invoke()

                'Run Proc here
                Dim Conn = New Framework.Connection
                Dim Comm = New SqlClient.SqlCommand

                ' Captured before the connection opens, so the time passed to Finalise includes
                ' connecting as well as running the procedure.
                Dim SqlStartTicks As Long = DateTime.Now.Ticks

                Try
                    _infoMessage = New StringBuilder
                    ' A failed open becomes a plain Exception, which the Catch EX below records in
                    ' the ProcResult instead of letting it escape to the caller.
                    If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(Conn.ConnectionError)

                    Comm.Connection = Conn.Conn

                    Comm.CommandType = CommandType.StoredProcedure
                    Comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(21112)
                    Comm.CommandText = ProcResult.ProcName
                    Comm.Parameters.AddRange(ParameterList.ToArray)

                    ' Added only after the connection is assigned, and removed in Finally so the
                    ' connection does not keep a reference to this instance's handler.
                    AddHandler Comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' No result set is read; the only output is the DBUserID parameter.
                    Comm.ExecuteNonQuery()

                    'Resolve Return i.e. Primary key for insert
                    If Comm.Parameters("@DBUserID").Value Is DBNull.Value Then
                        ProcResult.ReturnValue = Nothing
                    Else
                        ProcResult.ReturnValue = Comm.Parameters("@DBUserID").Value
                    End If

                    ProcResult.Finalise(Right4, SqlStartTicks, Nothing, Nothing, Nothing)
                Catch SqlEX As SqlClient.SqlException
                    ' SQL errors go in the fifth argument, while all other exceptions, including
                    ' the connection failure above, go in the fourth.
                    ProcResult.Finalise(Right4, SqlStartTicks, Nothing, Nothing, SqlEX)
                Catch EX As Exception
                    ProcResult.Finalise(Right4, SqlStartTicks, Nothing, EX, Nothing)
                Finally
                    ' Assigned in every outcome, so messages the server sent before an error are
                    ' still returned.
                    ProcResult.Information = _infoMessage
                    ' Comm.Connection is still Nothing when OpenConn failed, because it is
                    ' assigned only afterwards; this check skips RemoveHandler in that case.
                    If Not Comm.Connection Is Nothing Then RemoveHandler Comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Expire process related cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    If Not Conn Is Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    Comm.Dispose()
                End Try

                ' The return sits inside the outer Try, so HideDALHourGlass runs before the caller
                ' receives the result.
                Return ProcResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' It may fire several times in one execution, and each message goes on its own line. It
        ''' relies on Execute having created _infoMessage before the command runs.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Holds the list of data-layer caches that are invalidated after this silo's procedure runs.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Calls Clear on each listed silo's CacheItemList in sequence. Its only other effect is
        ''' setting RENNONOR.IsRefreshMenuCount.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Set together with the contact-log caches; it is the one step here that sets a flag
            ' instead of clearing a list.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.Job.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
            RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
            RENNONOR.DataLayer.Product.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductOption.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductSelectionItem.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
            RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierProduct.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierProduct_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            RENNONOR.DataLayer.TwoFactorDevice.CacheItemList.Clear()
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            RENNONOR.DataLayer.Config.CacheItemList.Clear()
            RENNONOR.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
