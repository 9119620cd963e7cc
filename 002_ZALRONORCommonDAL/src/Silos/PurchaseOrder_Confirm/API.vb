' Runs the usp_ProcessPurchaseOrder_Confirm stored procedure for one purchase order and then
' empties related data-layer caches. Execute opens a connection from the stored credentials,
' gathers server info messages through Proc_InfoMessage and passes timing and any exception to
' ProcResult.Finalise. The Finally block always attaches the messages, calls
' CacheExpiry.ExpireProcessRelatedCache and releases the connection. The caches cleared here are a
' narrower set than the cancel process clears: no job, production list or timesheet caches.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text


Namespace Silos.PurchaseOrder_Confirm

	Public Class API

		''' <summary>
		''' Kept from construction; each Execute opens its own connection with these.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "PurchaseOrder_Confirm"

		''' <summary>
		''' Returns True only for exactly one matching ID; zero or duplicate matches give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item In CacheItemList
						Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(
				Optional ByVal PurchaseOrderID As Integer? = Nothing) _
			As ProcResult

			Dim procParams As New List(Of SqlParameter)()
			Dim node As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' Omitting PurchaseOrderID sends Nothing as the parameter value.
				procParams.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

				Dim result As New ProcResult With {
				.ProcName = "usp_ProcessPurchaseOrder_Confirm",
				.RootName = "PurchaseOrder_Confirm",
				.Parameters = procParams,
				.ProcType = Constants.Enums.ProcType.PROCESS,
				.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim con As New Framework.Connection
				Dim cmd As New Data.SqlClient.SqlCommand

				' Captured before connecting, so Finalise's timing covers connection plus
				' execution.
				Dim started As Long = DateTime.Now.Ticks
				_infoMessage = New StringBuilder()
				Try
					con.OpenConn(_appDbCredentials.Server,
						_appDbCredentials.Database,
						_appDbCredentials.UserName,
						_appDbCredentials.Password)

					cmd.Connection = con.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_Confirm)
					cmd.CommandText = result.ProcName

					cmd.Parameters.AddRange(procParams.ToArray())

					' Handler is attached only after the connection exists and is detached in
					' Finally.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmd.ExecuteNonQuery()

					result.Finalise(
					node,
					started)
				Catch ex As SqlException
					' SqlException fills the fifth Finalise argument, any other exception the
					' fourth; the result carries the failure instead of throwing.
					result.Finalise(
					node,
					started,
					Nothing,
					Nothing,
					ex)
				Catch ex As Exception
					result.Finalise(
					node,
					started,
					Nothing,
					ex)
				Finally
					result.Information = _infoMessage
					' Guards the case where OpenConn failed and no connection was assigned to the
					' command.
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					' Caches are cleared whether or not the procedure succeeded.
					CacheExpiry.ExpireProcessRelatedCache()
					If con IsNot Nothing Then
						con.CloseConn()
					End If
					con.Dispose()
					cmd.Dispose()
				End Try
				Return result
			Finally
				' Runs even if an exception escapes before the inner Try.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
			' Appends one line per server message.
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

	Public Class CacheExpiry

		''' <summary>
		''' Empties each listed cache so later reads fetch fresh data instead of entries cached
		''' before the confirm.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheItemList.Clear()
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
			RENNONOR.DataLayer.StockAllocation.CacheItemList.Clear()
			RENNONOR.DataLayer.StockAllocation_Available.CacheItemList.Clear()
			RENNONOR.DataLayer.StockAllocation_Available_List.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
