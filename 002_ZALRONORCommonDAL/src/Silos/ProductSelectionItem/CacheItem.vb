' Holds one product selection query: its two parameter values, the result table inherited as
' MasterData, and the settings API.Get copies onto it. SQLParameters turns the values into
' procedure parameters, and ApplyLinq makes a new item whose table keeps only rows of the
' requested product type.
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.ProductSelectionItem
Public Class CacheItem
	Inherits Framework.CacheItem

	Public Sub New()
	End Sub

	Public Sub New(ParentProductID As Int32?, ProductTypeID As Int32?)
		Me.ParentProductID = ParentProductID
		Me.ProductTypeID = ProductTypeID
	End Sub


	Public Property ParentProductID As Int32?
	Public Property ProductTypeID As Int32?

	''' <summary>
	''' Builds a new list on each read, always with both parameters, even when a value is Nothing.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim p As New List(Of SqlParameter)
			p.Add(Helpers.ParameterHelper.CreateParameter("ParentProductID", SqlDbType.Int, ParameterDirection.Input, ParentProductID))
			p.Add(Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
			Return p
		End Get
	End Property

	''' <summary>
	''' Always the same two parameters as SQLParameters, so ApplyLinq takes its filtering branch.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim p As New List(Of SqlParameter)
			p.AddRange(SQLParameters)
			Return p
		End Get
	End Property

	Public Function ApplyLinq(ProductTypeID As Int32?) As CacheItem

		' Built with the cached ProductTypeID, then set to the requested one, so the copy
		' describes what was asked for: cached (5, Nothing) asked for type 3 becomes (5, 3).
		Dim currentAPI As New CacheItem(ParentProductID, Me.ProductTypeID)

		currentAPI.ProductTypeID = ProductTypeID

		currentAPI.CacheItemID = CacheItemID
		currentAPI.CacheExpiryMins = CacheExpiryMins
		currentAPI.ExpiryDateTime = ExpiryDateTime
		currentAPI.ProcName = ProcName
		currentAPI.RootName = RootName

		If Not (LinqParameters Is Nothing OrElse LinqParameters.Count = 0) Then

			Dim dtResults As IEnumerable(Of DataRow)

			Try
				dtResults = MasterData.
														AsEnumerable.
														Where(Function(row)
																	' With a requested type, only rows whose
																	' PRODUCTTYPEID equals it are kept; with Nothing,
																	' every row passes.
																	Return If(currentAPI.ProductTypeID.HasValue,
																						If(Not currentAPI.ProductTypeID.HasValue,
																							False,
																							row.Field(Of Int32?)(Fields.PRODUCTTYPEID) = currentAPI.ProductTypeID),
																							True)
																End Function).
														Select(Function(row) row)
			Catch ex As Exception
				' Where is deferred, so the predicate actually runs at Count and CopyToDataTable
				' below, outside this Try.
				Throw New Exception("Linq filtering exception for ProductSelectionItem", ex)
			End Try

			If Not dtResults Is Nothing AndAlso dtResults.Count > 0 Then
				currentAPI.MasterData = dtResults.CopyToDataTable
			Else
				' CopyToDataTable throws on an empty sequence, so when no row matches, an empty
				' clone with the same columns is used instead.
				currentAPI.MasterData = MasterData.Clone
			End If

		Else
			currentAPI.MasterData = MasterData.Copy
		End If

		Return currentAPI

	End Function

End Class


End Namespace
