' Holds the five search criteria for usp_GetMovement_CurrentTotalStock, turns them into SQL
' parameters, and keeps the loaded rows in MasterData. API.Get builds an item from its arguments
' and either reuses a matching cached item or fills MasterData from the proc and caches it. It
' then calls ApplyLinq with the caller's filters. ApplyLinq returns a new item with its own
' DataTable, so the cached item keeps the full result set for later calls.
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.Movement_CurrentTotalStock
Public Class CacheItem
	Inherits ZALRONOR.Common.DAL.Framework.CacheItem
	
	Public Property DBSearchText As String
	''' <summary>
	''' This is a plain Boolean, so an omitted argument arrives as False, and ApplyLinq treats False
	''' as no filter on that column.
	''' </summary>
	Public Property HasUnAllocatedStock As Boolean
	Public Property LocationID As Integer?
	Public Property ProductID As Integer?
	Public Property ProductTypeID As Integer?
	
	''' <summary>
	''' Builds a new list on each read, with one input parameter per criterion. API.Get reads it
	''' twice, once for Parameters and once for the command, so each use gets its own list.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim lookup = New List(Of SqlParameter)
			lookup.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
			lookup.Add(ParameterHelper.CreateParameter("HasUnAllocatedStock", SqlDbType.Bit, ParameterDirection.Input, HasUnAllocatedStock))
			lookup.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
			lookup.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
			lookup.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
			Return lookup
		End Get
	End Property
	
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim lookup = New List(Of SqlParameter)
			lookup.AddRange(SQLParameters)
			Return lookup
		End Get
	End Property
	
	Public Sub New()
	End Sub
	
	Public Sub New(DBSearchText As String, HasUnAllocatedStock As Boolean, LocationID As Integer?, ProductID As Integer?, ProductTypeID As Integer?)
		Me.DBSearchText = DBSearchText
		Me.HasUnAllocatedStock = HasUnAllocatedStock
		Me.LocationID = LocationID
		Me.ProductID = ProductID
		Me.ProductTypeID = ProductTypeID
	End Sub
	
	''' <summary>
	''' The returned item takes its filter values from the arguments, not from Me. It carries over
	''' DBSearchText, the ID, expiry and proc names. A row is kept only if it passes every filter
	''' that is set.
	''' </summary>
	Public Function ApplyLinq(HasUnAllocatedStock As Boolean, LocationID As Integer?, ProductID As Integer?, ProductTypeID As Integer?) As CacheItem
		Dim instance = New CacheItem(DBSearchText, Me.HasUnAllocatedStock, Me.LocationID, Me.ProductID, Me.ProductTypeID)
		instance.HasUnAllocatedStock = HasUnAllocatedStock
		instance.LocationID = LocationID
		instance.ProductID = ProductID
		instance.ProductTypeID = ProductTypeID
		instance.CacheItemID = CacheItemID
		instance.CacheExpiryMins = CacheExpiryMins
		instance.ExpiryDateTime = ExpiryDateTime
		instance.ProcName = ProcName
		instance.RootName = RootName
		Dim subset As IEnumerable(Of DataRow)
		
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Try
				subset = MasterData.AsEnumerable.Where(
					Function(row)
						' Only True filters. For example, HasUnAllocatedStock True keeps a row
						' only when its HASUNALLOCATEDSTOCK is True. Field(Of Boolean) throws if
						' that column holds DBNull.
						If instance.HasUnAllocatedStock Then
							If instance.HasUnAllocatedStock = False _
								OrElse row.Field(Of Boolean)(Fields.HASUNALLOCATEDSTOCK) = False Then
								Return False
							End If
						End If
						
						' A set ID keeps only rows with an equal value. A DBNull row value makes
						' the nullable comparison Nothing, which drops through to Else and
						' excludes the row. For example, LocationID 3 keeps LOCATIONID 3 and drops
						' 5 or null.
						If instance.LocationID IsNot Nothing Then
							If instance.LocationID Is Nothing Then
								Return False
							ElseIf row.Field(Of Integer?)(Fields.LOCATIONID) = instance.LocationID Then
								' Test passed
							Else
								Return False
							End If
						End If
						
						If instance.ProductID IsNot Nothing Then
							If instance.ProductID Is Nothing Then
								Return False
							ElseIf row.Field(Of Integer?)(Fields.PRODUCTID) = instance.ProductID Then
								' Test passed
							Else
								Return False
							End If
						End If
						
						If instance.ProductTypeID IsNot Nothing Then
							If instance.ProductTypeID Is Nothing Then
								Return False
							ElseIf row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = instance.ProductTypeID Then
								' Test passed
							Else
								Return False
							End If
						End If
						
						Return True
					End Function
				).Select(Function(row) row)
				
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for Movement_CurrentTotalStock", ex)
			End Try
			' The filter is deferred and runs here. CopyToDataTable throws on an empty sequence,
			' so no matches falls back to Clone, which keeps the columns with no rows.
			If subset IsNot Nothing AndAlso subset.Count > 0 Then
				instance.MasterData = subset.CopyToDataTable
			Else
				instance.MasterData = MasterData.Clone
			End If
		Else
			instance.MasterData = MasterData.Copy
		End If
		
		Return instance
	End Function
	
End Class
End Namespace
