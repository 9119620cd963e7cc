' Runs the usp_ProcessPurchaseOrder_Cancel stored procedure for one purchase order, then empties a
' set of data-layer caches. API.Execute builds the parameter list and opens a connection from the
' stored credentials. Server info messages are collected through Proc_InfoMessage, and the timing
' and any exception are handed to ProcResult.Finalise. Whatever the outcome, the Finally block
' attaches the messages, calls CacheExpiry.ExpireProcessRelatedCache and releases the connection
' and command. The busy indicator is hidden on every exit.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.PurchaseOrder_Cancel

	Public Class API

		''' <summary>
		''' Supplied once at construction and used to open a fresh connection on every Execute call.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Replaced at the start of each Execute, so result.Information only carries messages
		''' raised by that call's procedure.
		''' </summary>
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "PurchaseOrder_Cancel"

		''' <summary>
		''' True only when exactly one cached item has the given ID; no match, or two items sharing
		''' an ID such as 5, both yield False.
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

				' PurchaseOrderID is passed through as given, including Nothing when the caller
				' omits it.
				procParams.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

				Dim result As New ProcResult With {
				.ProcName = "usp_ProcessPurchaseOrder_Cancel",
				.RootName = "PurchaseOrder_Cancel",
				.Parameters = procParams,
				.ProcType = Constants.Enums.ProcType.PROCESS,
				.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold}
				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim con As New Framework.Connection
				Dim cmd As New Data.SqlClient.SqlCommand

				' Taken before the connection opens, so the elapsed time reported through Finalise
				' includes connecting.
				Dim started As Long = DateTime.Now.Ticks
				_infoMessage = New StringBuilder()
				Try
					con.OpenConn(_appDbCredentials.Server,
						_appDbCredentials.Database,
						_appDbCredentials.UserName,
						_appDbCredentials.Password)

					cmd.Connection = con.Conn
					cmd.CommandType = CommandType.StoredProcedure
					' The timeout is looked up per procedure rather than using the command
					' default.
					cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_Cancel)
					cmd.CommandText = result.ProcName

					cmd.Parameters.AddRange(procParams.ToArray())

					' Every message the server sends while the procedure runs lands in
					' _infoMessage via Proc_InfoMessage.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmd.ExecuteNonQuery()

					result.Finalise(
					node,
					started)
				Catch ex As SqlException
					' SQL errors go to Finalise in the fifth argument and other exceptions in the
					' fourth, so the result records the kind of failure; neither is rethrown to
					' the caller.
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
					' If OpenConn threw, cmd.Connection was never assigned, and removing a handler
					' from Nothing would throw inside Finally.
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					' Runs after failures as well as successes, so the listed caches are emptied
					' even when the procedure raised an error.
					CacheExpiry.ExpireProcessRelatedCache()
					If con IsNot Nothing Then
						con.CloseConn()
					End If
					con.Dispose()
					cmd.Dispose()
				End Try
				Return result
			Finally
				' The outer Finally hides the indicator on every path out, including an exception
				' thrown while building parameters.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

	''' <summary>
	''' Clearing these lists makes each listed data-layer cache drop entries held from before the
	''' cancel, so its next read returns to the database.
	''' </summary>
	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()

			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.Job.CacheItemList.Clear()
			RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.Job_Cost.CacheItemList.Clear()
			RENNONOR.DataLayer.Job_CostSummary.CacheItemList.Clear()
			RENNONOR.DataLayer.Job_Editor.CacheItemList.Clear()
			RENNONOR.DataLayer.Job_List.CacheItemList.Clear()
			RENNONOR.DataLayer.Job_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProduct.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProduct_Required.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProduct_Total.CacheItemList.Clear()
			RENNONOR.DataLayer.JobProductItem.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_CurrentStockReq.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_CurrentTotalStock.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionList_List.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionListItem.CacheItemList.Clear()
			RENNONOR.DataLayer.ProductionListItem_ReturnToStock.CacheItemList.Clear()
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
			RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
