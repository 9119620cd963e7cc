' Holds one contact list query: the four filter values, the stored-procedure parameters built from
' them and, through the base class, the loaded rows in MasterData. API.Get builds one from the
' request, loads it or swaps in a cached one, then calls ApplyLinq with the caller's filters.
' ApplyLinq returns a new item with those filters and only the matching rows, so the cached item's
' table is never altered.
Imports System.Data.SqlClient

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.Contact_SimpleList
Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Public Properties "
	Public Property ClientID As Int32?

	Public Property ContactID As Int32?

	Public Property IsActive As Boolean

	Public Property SupplierID As Int32?
#End Region

#Region " Read-only "
	''' <summary>
	''' Builds a new list on every read, with one input parameter per filter in a fixed order; the
	''' values are passed to CreateParameter as they are, including null IDs.
	''' </summary>
	Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)()

			params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			params.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
			params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
			params.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

			Return params
		End Get
	End Property

	''' <summary>
	''' Holds the same four parameters, so the count check in ApplyLinq always finds some and
	''' filtering always runs.
	''' </summary>
	Public Shadows ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)()

			params.AddRange(SQLParameters)

			Return params
		End Get
	End Property
#End Region

#Region " Public Constructors "
	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ClientID As Int32?, ContactID As Int32?, IsActive As Boolean, SupplierID As Int32?)
		Me.ClientID = ClientID
		Me.ContactID = ContactID
		Me.IsActive = IsActive
		Me.SupplierID = SupplierID
	End Sub
#End Region

#Region " Public Apply Linq "
	Public Shadows Function ApplyLinq(ClientID As Int32? _
			, ContactID As Int32? _
			, IsActive As Boolean _
			, SupplierID As Int32? _
			) As CacheItem

		' The constructor values are overwritten just below; what matters is that a new item is
		' returned, so the source item keeps its own filters and table.
		Dim myCacheItem As New CacheItem(Me.ClientID, Me.ContactID, Me.IsActive, Me.SupplierID)

		'Assign the current parameters to the new cacheItem
		myCacheItem.ClientID = ClientID
		myCacheItem.ContactID = ContactID
		myCacheItem.IsActive = IsActive
		myCacheItem.SupplierID = SupplierID

		'Preserve the settings which apply to all cache items
		myCacheItem.CacheItemID = CacheItemID
		' The ID, expiry and procedure name are carried over so the result can still be tied to
		' the cache entry it came from.
		myCacheItem.CacheExpiryMins = CacheExpiryMins
		myCacheItem.ExpiryDateTime = ExpiryDateTime
		myCacheItem.ProcName = ProcName
		myCacheItem.RootName = RootName

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim linqFilteredRows As IEnumerable(Of DataRow)

			Try
				' An empty filter lets every row through; a set filter keeps only rows whose
				' column equals it, and IsActive True keeps only rows with ISACTIVE true. For
				' example, ClientID 5 with all others empty keeps the rows whose CLIENTID is 5.
				linqFilteredRows = (From row In MasterData.AsEnumerable
					Where(
						(Not myCacheItem.ClientID.HasValue OrElse (myCacheItem.ClientID.HasValue AndAlso row.Field(Of Int32?)(Fields.CLIENTID) = myCacheItem.ClientID)) _
						AndAlso (Not myCacheItem.ContactID.HasValue OrElse (myCacheItem.ContactID.HasValue AndAlso row.Field(Of Int32?)(Fields.CONTACTID) = myCacheItem.ContactID)) _
						AndAlso (Not myCacheItem.IsActive OrElse (myCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
						AndAlso (Not myCacheItem.SupplierID.HasValue OrElse (myCacheItem.SupplierID.HasValue AndAlso row.Field(Of Int32?)(Fields.SUPPLIERID) = myCacheItem.SupplierID))
					)
					Select row)
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for Contact_SimpleList", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies
			' the same columns with no rows.
			If linqFilteredRows IsNot Nothing AndAlso linqFilteredRows.Count > 0 Then
				myCacheItem.MasterData = linqFilteredRows.CopyToDataTable
			Else
				myCacheItem.MasterData = MasterData.Clone
			End If
		Else
			myCacheItem.MasterData = MasterData.Copy
		End If

		Return myCacheItem
	End Function
#End Region

End Class
End Namespace
