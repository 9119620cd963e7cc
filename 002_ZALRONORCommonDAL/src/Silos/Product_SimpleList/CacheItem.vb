' Holds the IsActive and ProductTypeID criteria for the simple product list with the rows loaded
' for them. API.Get passes SQLParameters to usp_GetProduct_SimpleList and keeps the loaded item in
' its cache list. It returns ApplyLinq's copy, which is filtered with the caller's values, because
' a reused cached item may have been loaded under other criteria.
Imports ZALRONOR.Common.DAL.Framework 
Imports ZALRONOR.Common.DAL.Helpers 

Namespace Silos.Product_SimpleList
	Public Class CacheItem : Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Properties"

		Public Property IsActive As Boolean
		Public Property ProductTypeID As Integer?

#End Region

		''' <summary>
		''' A new list on each read, with two input parameters named as the properties; a Nothing
		''' ProductTypeID is passed on as is.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim _sqlParameters As New List(Of SqlClient.SqlParameter)
				_sqlParameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				_sqlParameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))

				Return _sqlParameters
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim _linqParameters As New List(Of SqlClient.SqlParameter)
				_linqParameters.AddRange(Me.SQLParameters)

				Return _linqParameters
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(IsActive As Boolean, ProductTypeID As Integer?)
			Me.IsActive = IsActive
			Me.ProductTypeID = ProductTypeID
		End Sub

		Public Function ApplyLinq(IsActive As Boolean, ProductTypeID As Integer?) As CacheItem

			Dim _copy As New CacheItem(Me.IsActive, Me.ProductTypeID)
			_copy.IsActive = IsActive
			_copy.ProductTypeID = ProductTypeID

			_copy.CacheItemID = Me.CacheItemID
			_copy.CacheExpiryMins = Me.CacheExpiryMins
			_copy.ExpiryDateTime = Me.ExpiryDateTime
			_copy.ProcName = Me.ProcName
			_copy.RootName = Me.RootName

			' Apply filters to the MasterData per Linq (which in theory should create an indexed IEnumerable list of DataRows)
			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim foundData As IEnumerable(Of DataRow)
				Try
					' IsActive False keeps every row, and True keeps rows whose ISACTIVE is True.
					' ProductTypeID Nothing keeps every row; otherwise only equal PRODUCTTYPEID
					' rows remain, so False with ID 2 keeps active and inactive type 2 rows.
					foundData  = From row As DataRow In Me.MasterData Where CBool(
                      (Not _copy.IsActive OrElse (_copy.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))  AndAlso  
                      (If(Not _copy.ProductTypeID Is Nothing, If(Not _copy.ProductTypeID Is Nothing, Nullable.Equals(row.Field(Of Integer?)(Fields.PRODUCTTYPEID), _copy.ProductTypeID),Nothing), True))
                     )
               Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Product_SimpleList", ex)
				End Try

				' No match gives a columns-only Clone, since CopyToDataTable throws on an empty
				' sequence.
				If foundData IsNot Nothing AndAlso foundData.Count > 0 Then
					_copy.MasterData = foundData.CopyToDataTable
				Else
					_copy.MasterData = Me.MasterData.Clone
				End If
			Else
				_copy.MasterData = Me.MasterData.Copy
			End If

			Return _copy

		End Function

	End Class
End Namespace
