' Describes one cached result of PurchaseOrderCreditLine data together with its two optional
' filter keys. It turns those keys into SQL input parameters. It can also derive a narrower cache
' item from a table that is already loaded. ApplyLinq copies the cache bookkeeping from the
' current item, filters its MasterData in memory by whichever keys are given, and returns the new
' item, so a loaded set can serve later lookups without another database call.
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrderCreditLine
	Public Class CacheItem
		Inherits ZALRONOR.Common.DAL.Framework.CacheItem

		Public Property PurchaseOrderCreditLineID As Int32?
		Public Property PurchaseOrderID As Int32?

		''' <summary>
		''' Builds a new list on every read, with one Int input parameter per key; a key left as
		''' Nothing is still added, and its null value is handed to ParameterHelper.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim ParameterList As New List(Of SqlParameter)
				ParameterList.Add(ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderCreditLineID))
				ParameterList.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderID))
				Return ParameterList
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim ParameterList As New List(Of SqlParameter)
				ParameterList.AddRange(Me.SQLParameters)
				Return ParameterList
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(
				ByVal PurchaseOrderCreditLineID As Int32?,
				ByVal PurchaseOrderID As Int32?)
			Me.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID
			Me.PurchaseOrderID = PurchaseOrderID
		End Sub

		Public Function ApplyLinq(
				ByVal PurchaseOrderCreditLineID As Int32?,
				ByVal PurchaseOrderID As Int32?) As CacheItem
			Dim c As New CacheItem(Me.PurchaseOrderCreditLineID, Me.PurchaseOrderID)
			' Copy all of the passed parameter values
			c.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID
			c.PurchaseOrderID = PurchaseOrderID
			' Copy other properties
			c.CacheItemID = Me.CacheItemID
			c.CacheExpiryMins = Me.CacheExpiryMins
			c.ExpiryDateTime = Me.ExpiryDateTime
			c.ProcName = Me.ProcName
			c.RootName = Me.RootName

			If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
				Dim rows As IEnumerable(Of DataRow)

				Try
					' A key that is Nothing drops out of the filter; with PurchaseOrderID = 7 and
					' PurchaseOrderCreditLineID = Nothing, only rows whose PURCHASEORDERID field
					' equals 7 are kept.
					rows = From row In Me.MasterData
						Where
							(If(Not c.PurchaseOrderCreditLineID Is Nothing, row.Field(Of Int32?)(Fields.PURCHASEORDERCREDITLINEID) = c.PurchaseOrderCreditLineID, True) AndAlso
							 If(Not c.PurchaseOrderID Is Nothing, row.Field(Of Int32?)(Fields.PURCHASEORDERID) = c.PurchaseOrderID, True))
						Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for PurchaseOrderCreditLine", ex)
				End Try

				' When no row matches, an empty table with the same columns is stored instead of
				' Nothing, since CopyToDataTable cannot be called on an empty sequence.
				If Not rows Is Nothing AndAlso rows.Count > 0 Then
					c.MasterData = rows.CopyToDataTable
				Else
					' Adding this bit of code so that children know that Master record exists
					c.MasterData = Me.MasterData.Clone
				End If
			Else
				c.MasterData = Me.MasterData.Copy
			End If

			Return c
		End Function

	End Class
End Namespace
