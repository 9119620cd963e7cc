' Holds the filter criteria for a product list query together with the rows loaded for them, and
' derives filtered copies of those rows in memory. SQLParameters turns the seven criteria into
' stored-procedure input parameters, and LinqParameters returns the same seven in a separate list.
' ApplyLinq takes new criteria and builds a copy whose DBSearchText stays that of the source. It
' filters the source's MasterData row by row into that copy, so one loaded data set can serve
' several filter combinations without the source item being changed.
Imports ZALRONOR.Common.DAL.Framework 
Imports ZALRONOR.Common.DAL.Helpers 

Namespace Silos.Product_List
	Public Class CacheItem : Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Properties"

		Public Property DBSearchText As String
		Public Property IsActive As Boolean
		Public Property IsConsumable As Boolean
		Public Property IsNotProductSelection As Boolean
		Public Property IsProductSelection As Boolean
		Public Property ProductTypeID As Integer?
		Public Property SupplierID As Integer?

#End Region

		''' <summary>
		''' Returns a new list on each read holding seven input parameters, one per criterion, named
		''' as the properties; the nullable IDs are passed to ParameterHelper as they are, Nothing
		''' included.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim _sqlParameters As New List(Of SqlClient.SqlParameter)
				_sqlParameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
				_sqlParameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				_sqlParameters.Add(ParameterHelper.CreateParameter("IsConsumable", SqlDbType.Bit, ParameterDirection.Input, IsConsumable))
				_sqlParameters.Add(ParameterHelper.CreateParameter("IsNotProductSelection", SqlDbType.Bit, ParameterDirection.Input, IsNotProductSelection))
				_sqlParameters.Add(ParameterHelper.CreateParameter("IsProductSelection", SqlDbType.Bit, ParameterDirection.Input, IsProductSelection))
				_sqlParameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
				_sqlParameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

				Return _sqlParameters
			End Get
		End Property

		''' <summary>
		''' Copies SQLParameters into another new list, so it holds the same seven entries;
		''' ApplyLinq only tests that it is non-empty.
		''' </summary>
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

		''' <summary>
		''' Sets all seven criteria at once; ApplyLinq uses it to start a copy from the source's
		''' values.
		''' </summary>
		Public Sub New(DBSearchText As String, IsActive As Boolean, IsConsumable As Boolean, IsNotProductSelection As Boolean, IsProductSelection As Boolean, ProductTypeID As Integer?, SupplierID As Integer?)
			Me.DBSearchText = DBSearchText
			Me.IsActive = IsActive
			Me.IsConsumable = IsConsumable
			Me.IsNotProductSelection = IsNotProductSelection
			Me.IsProductSelection = IsProductSelection
			Me.ProductTypeID = ProductTypeID
			Me.SupplierID = SupplierID
		End Sub

		''' <summary>
		''' Returns a new item carrying the given criteria and a MasterData table of only the
		''' matching rows; the source item and its MasterData are not modified.
		''' </summary>
		Public Function ApplyLinq(IsActive As Boolean, IsConsumable As Boolean, IsNotProductSelection As Boolean, IsProductSelection As Boolean, ProductTypeID As Integer?, SupplierID As Integer?) As CacheItem

			Dim _copy As New CacheItem(Me.DBSearchText, Me.IsActive, Me.IsConsumable, Me.IsNotProductSelection, Me.IsProductSelection, Me.ProductTypeID, Me.SupplierID)
			_copy.IsActive = IsActive
			_copy.IsConsumable = IsConsumable
			_copy.IsNotProductSelection = IsNotProductSelection
			_copy.IsProductSelection = IsProductSelection
			_copy.ProductTypeID = ProductTypeID
			_copy.SupplierID = SupplierID

			' Only these five base members carry over, so any other base state starts at its
			' default on the copy.
			_copy.CacheItemID = Me.CacheItemID
			_copy.CacheExpiryMins = Me.CacheExpiryMins
			_copy.ExpiryDateTime = Me.ExpiryDateTime
			_copy.ProcName = Me.ProcName
			_copy.RootName = Me.RootName

			' Apply filters to the MasterData per Linq (which in theory should create an indexed IEnumerable list of DataRows)
			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim foundData As IEnumerable(Of DataRow)
				Try
					' A True flag keeps rows whose column is True, and a False flag applies no
					' filter. A Nothing ID applies no filter; otherwise the column must equal it,
					' so a row with a null ID never matches a given ID. Example: IsActive True,
					' ProductTypeID 3 and SupplierID Nothing keep a row with ISACTIVE True and
					' PRODUCTTYPEID 3, whatever its SUPPLIERID. Because of OrElse, a Boolean
					' column is read only when its flag is True, and Field(Of Boolean) throws on a
					' null value.
					foundData  = From row As DataRow In Me.MasterData Where CBool(
                      (Not _copy.IsActive OrElse (_copy.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))  AndAlso  
						  (Not _copy.IsConsumable OrElse (_copy.IsConsumable AndAlso row.Field(Of Boolean)(Fields.ISCONSUMABLE)))  AndAlso  
                      (Not _copy.IsNotProductSelection OrElse (_copy.IsNotProductSelection AndAlso row.Field(Of Boolean)(Fields.ISNOTPRODUCTSELECTION)))  AndAlso  
						  (Not _copy.IsProductSelection OrElse (_copy.IsProductSelection AndAlso row.Field(Of Boolean)(Fields.ISPRODUCTSELECTION)))  AndAlso  
                      (If(Not _copy.ProductTypeID Is Nothing, If(Not _copy.ProductTypeID Is Nothing, Nullable.Equals(row.Field(Of Integer?)(Fields.PRODUCTTYPEID), _copy.ProductTypeID),Nothing), True))  AndAlso  
                      (If(Not _copy.SupplierID Is Nothing, If(Not _copy.SupplierID Is Nothing, Nullable.Equals(row.Field(Of Integer?)(Fields.SUPPLIERID), _copy.SupplierID),Nothing), True))
                     )
               Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Product_List", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so no match yields Clone, a table
				' with the source's columns but no rows, rather than Nothing.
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
