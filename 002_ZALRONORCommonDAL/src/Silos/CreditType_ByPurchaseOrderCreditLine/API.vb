' Serves credit-type rows for a purchase-order credit line from an in-memory cache, and runs
' usp_GetCreditType_ByPurchaseOrderCreditLine only when no live cached entry matches. API.Get
' first drops expired entries from CacheItemList. It then looks among the remaining entries,
' latest expiry first, for one whose PurchaseOrderCreditLineID matches exactly. On a miss it fills
' a DataTable from the database, trims it to MaxRows, stores it on a new CacheItem and adds that
' item to the list. CacheItem holds the key and builds the command's single Int parameter, and
' Fields names the result columns.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports AppDBCredentials = ZALRONOR.Common.DAL.Framework.AppDBCredentials
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.CreditType_ByPurchaseOrderCreditLine
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "CreditType_ByPurchaseOrderCreditLine"
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one entry has this ID, so both a missing ID and a
				' duplicated ID give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional ByVal PurchaseOrderCreditLineID As Integer? = Nothing) As CacheItem
			Dim dc As New CacheItem(PurchaseOrderCreditLineID)
			Dim result As CacheItem
			Dim authTicket As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Takes each entry once and puts it back only if its expiry is still in the
				' future, so expired entries leave the list. Count is read once, before the loop
				' starts.
				For n = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
				Next

				' In both branches the first exact key match, taken in latest-expiry order,
				' becomes dc. If nothing matches, dc stays the fresh item with no MasterData.
				For Each item As CacheItem In CacheItemList.OrderByDescending(Function(o) o.ExpiryDateTime)
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.PurchaseOrderCreditLineID, PurchaseOrderCreditLineID) Then
							dc = item
							Exit For
						End If
					Else
						If Not GeneralHelpers.ExactMatch(item.PurchaseOrderCreditLineID, PurchaseOrderCreditLineID) Then Continue For
						dc = item
						Exit For
					End If
				Next

				'' If No Cache Item is found, get the data and push a new CacheItem to CacheItemList
				If dc.MasterData Is Nothing Then
					' Miss path: the tick count at this moment becomes the entry's CacheItemID,
					' which CacheExists later looks up.
					dc.CacheItemID = DateTime.Now.Ticks
					dc.ProcName = "usp_GetCreditType_ByPurchaseOrderCreditLine"
					dc.RootName = "CreditType_ByPurchaseOrderCreditLine"
					dc.PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
					dc.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCreditType_ByPurchaseOrderCreditLine)
					dc.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCreditType_ByPurchaseOrderCreditLine)
					dc.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCreditType_ByPurchaseOrderCreditLine)
					Dim daoConn As New Connection
					Dim daoCmd As SqlCommand
					Dim sdpAdp As New SqlDataAdapter
					Dim dtMaster As New DataTable
					Dim t1 As Long = DateTime.Now.Ticks

					dc.Parameters = dc.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						daoConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
						daoCmd = New SqlCommand With {
							.Connection = daoConn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = dc.QueryTimeout,
							.CommandText = dc.ProcName
						}
						daoCmd.Parameters.AddRange(dc.SQLParameters.ToArray)
						sdpAdp.SelectCommand = daoCmd
						dtMaster.BeginLoadData()
						sdpAdp.Fill(dtMaster)
						dtMaster.EndLoadData()

						' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes
						' True and only the first 500 rows are kept. If MaxRows is Nothing, the
						' comparison gives Nothing, which If treats as False, so no rows are cut.
						If dtMaster.Rows.Count > dc.MaxRows Then
							dc.IsMaxRows = True
							dtMaster = dtMaster.AsEnumerable.Take(dc.MaxRows.Value).CopyToDataTable
						End If

						dc.MasterData = dtMaster
						' The item is cached only when the fill succeeds; an exception jumps past
						' this line, so failed loads are never cached.
						CacheItemList.Add(dc)
						dc.Finalise(authTicket, t1, Nothing, Nothing, Nothing)
					Catch ex As SqlException
						dc.Finalise(authTicket, t1, Nothing, Nothing, ex)
					Catch ex As Exception
						dc.Finalise(authTicket, t1, Nothing, ex, Nothing)
					Finally
						daoConn?.CloseConn()
						daoConn.Dispose()
						sdpAdp.Dispose()
					End Try

					' A failed item is returned as it is, without the max-rows callback, and the
					' outer Finally still hides the hourglass.
					If Not dc.Success Then Return dc
				End If

				' IsMaxRows is kept on the cached item, so cache hits of a truncated result raise
				' the callback again.
				If dc.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(dc)
				result = dc
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

			Return result
		End Function
	End Class

	Public Class CacheExpiry

	End Class

	Public Class CacheItem
		Inherits ZALRONOR.Common.DAL.Framework.CacheItem
		''' <summary>
		''' Cache key; it is also the only value the stored procedure receives, and Nothing is
		''' passed through unchanged.
		''' </summary>
		Public Property PurchaseOrderCreditLineID As Integer?

		''' <summary>
		''' Builds a new single-element list on every read.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				result.Add(ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderCreditLineID))
				Return result
			End Get
		End Property
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property
		Public Sub New()
		End Sub

		Public Sub New(ByVal PurchaseOrderCreditLineID As Integer?)
			Me.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID
		End Sub
	End Class

	Public Module Fields
		Public CREDITTYPEID As String = "CREDITTYPEID"
		Public CREDITTYPENAME As String = "CREDITTYPENAME"
		Public PURCHASEORDERCREDITLINEID As String = "PURCHASEORDERCREDITLINEID"
	End Module
End Namespace
