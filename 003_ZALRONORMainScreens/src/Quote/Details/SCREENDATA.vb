' Holds shared cache handles for a quote details screen and its item and option grids, plus the
' parameters used to open that screen for a quote. Each module keeps one required main cache entry
' and, in two of them, optional lookup entries. Each module's IsValid checks its entries against
' the data layer cache and their expiry times. Module properties are shared by every caller, so
' clearing an entry in IsValid affects all users.
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Framework.Nullables
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.DataModels
Imports ZALRONOR.Common.Helpers.RENNONOR


Namespace Quote.Details

	Module SCREENDATA

		''' <summary>
		''' Main cache entry; while it is Nothing, IsValid returns False, so it must be assigned
		''' before the screen data counts as valid.
		''' </summary>
		Public Property CacheItem As CacheItem

		''' <summary>
		''' Combo box lookup entries are optional: IsValid skips a Nothing entry instead of failing
		''' on it.
		''' </summary>
		Public Property BuildTypeIDComboBox_CACHEITEM As CacheItem
		Public Property CabTypeIDComboBox_CACHEITEM As CacheItem
		Public Property ClientIDComboBox_CACHEITEM As CacheItem
		Public Property EndClientIDComboBox_CACHEITEM As CacheItem
		Public Property HeightDimensionTypeIDComboBox_CACHEITEM As CacheItem
		Public Property LengthDimensionTypeIDComboBox_CACHEITEM As CacheItem
		Public Property ManufacturerIDComboBox_CACHEITEM As CacheItem
		Public Property QuoteByUIDComboBox_CACHEITEM As CacheItem
		Public Property WidthDimensionTypeIDComboBox_CACHEITEM As CacheItem
		Public Property ClientContactIDComboBox_CACHEITEM As CacheItem
		Public Property VehicleModelIDComboBox_CACHEITEM As CacheItem


		''' <summary>
		''' Checks the main entry, then each combo entry in declaration order, and returns False at
		''' the first entry that is missing from its cache or expired, setting only that property to
		''' Nothing. Later entries go unchecked, so if the client and manufacturer entries have both
		''' expired, one call clears only the client entry, and a later call clears the manufacturer
		''' entry.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			End If

			' Or evaluates both operands, so ExpiryDateTime is read even when CacheExists returns
			' False; an expiry equal to DateTime.Now already counts as expired.
			If Not DataLayer.Quote.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			If BuildTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.BuildType.CacheExists(BuildTypeIDComboBox_CACHEITEM.CacheItemID) Or BuildTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				BuildTypeIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If CabTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.CabType.CacheExists(CabTypeIDComboBox_CACHEITEM.CacheItemID) Or CabTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				CabTypeIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If ClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or ClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ClientIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If EndClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.EndClient.CacheExists(EndClientIDComboBox_CACHEITEM.CacheItemID) Or EndClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				EndClientIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			' The height, length and width entries are all checked against the same DimensionType
			' cache.
			If HeightDimensionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DimensionType.CacheExists(HeightDimensionTypeIDComboBox_CACHEITEM.CacheItemID) Or HeightDimensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				HeightDimensionTypeIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If LengthDimensionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DimensionType.CacheExists(LengthDimensionTypeIDComboBox_CACHEITEM.CacheItemID) Or LengthDimensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				LengthDimensionTypeIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If ManufacturerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Manufacturer.CacheExists(ManufacturerIDComboBox_CACHEITEM.CacheItemID) Or ManufacturerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ManufacturerIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If QuoteByUIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DBUser_List.CacheExists(QuoteByUIDComboBox_CACHEITEM.CacheItemID) Or QuoteByUIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				QuoteByUIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If WidthDimensionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DimensionType.CacheExists(WidthDimensionTypeIDComboBox_CACHEITEM.CacheItemID) Or WidthDimensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				WidthDimensionTypeIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If ClientContactIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Contact_SimpleList.CacheExists(ClientContactIDComboBox_CACHEITEM.CacheItemID) Or ClientContactIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ClientContactIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If VehicleModelIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.VehicleModel.CacheExists(VehicleModelIDComboBox_CACHEITEM.CacheItemID) Or VehicleModelIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				VehicleModelIDComboBox_CACHEITEM = Nothing
				Return False
			End If

			Return True
		End Function

	End Module

	Module QuoteItemGrid_DATA

		Public Property CacheItem As CacheItem
		Public Property ItemTypeID_CACHEITEM As CacheItem

		''' <summary>
		''' Applies the same rules to the quote item grid: a Nothing main entry fails, and the item
		''' type entry fails only when it is set and stale.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			End If

			If Not DataLayer.QuoteItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			If ItemTypeID_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.ItemType.CacheExists(ItemTypeID_CACHEITEM.CacheItemID) Or ItemTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ItemTypeID_CACHEITEM = Nothing
				Return False
			End If

			Return True
		End Function

	End Module

	Module QuoteOptionGrid_DATA

		Public Property CacheItem As CacheItem

		''' <summary>
		''' Has only a main entry, which is valid when it is set, still present in the QuoteOption
		''' cache and not yet expired.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			End If

			If Not DataLayer.QuoteOption.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If


			Return True
		End Function

	End Module

	''' <summary>
	''' Sent when the screen is opened; HasSpawnCallValue shows whether a quote ID came with it.
	''' </summary>
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

		Private _QuoteID As Integer?
		Public Property QuoteID As Integer?
			Get
				Return _QuoteID
			End Get
			Set(value As Integer?)
				_QuoteID = value
				If value.HasValue Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

	End Class

End Namespace
