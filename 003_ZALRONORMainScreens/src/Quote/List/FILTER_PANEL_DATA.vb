' Keeps module-level cache handles for the quote list filter combo boxes and judges whether each
' one is still usable. Because this is a module, the eight properties are shared by every caller
' and persist between calls until they are cleared or reassigned. IsValid checks the filters in a
' fixed order and skips any combo box whose permission is not Allowed. The first handle that is
' missing, gone from its data layer cache, or expired makes it return False, which the comments
' mark as the cue to reload the cache.
Option Infer On

Imports RalnoRo.WinForms
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls

Namespace Quote.List
	Friend Module FILTER_PANEL_DATA

		''' <summary>
		''' Each property holds the cache handle for one filter's list; Nothing means it is not
		''' loaded yet or IsValid discarded it as stale.
		''' </summary>
		Public Property ClientID_CACHEITEM As DAL.Framework.CacheItem

		Public Property QuoteByUID_CACHEITEM As DAL.Framework.CacheItem

		Public Property QuoteStatusID_CACHEITEM As DAL.Framework.CacheItem

		Public Property ManufacturerID_CACHEITEM As DAL.Framework.CacheItem

		Public Property VehicleModelID_CACHEITEM As DAL.Framework.CacheItem

		Public Property CabTypeID_CACHEITEM As DAL.Framework.CacheItem

		Public Property BuildTypeID_CACHEITEM As DAL.Framework.CacheItem

		Public Property EndClientID_CACHEITEM As DAL.Framework.CacheItem

		''' <summary>
		''' Returns True only when every filter the user is allowed to use has a live cache handle;
		''' filters with any other permission type are ignored, so their handles may be Nothing
		''' without failing the check.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean

			'ClientID_CACHEITEM
			If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				' A missing handle fails at once without being cleared, and the filters after this
				' one are not checked on this call.
				If ClientID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				' Or does not short-circuit, so CacheExists runs and ExpiryDateTime is read even
				' when the first test already decides the result. Expiry is inclusive: with an
				' ExpiryDateTime of 10:00:00, a call at exactly 10:00:00 treats the handle as
				' stale.
				If Not RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or DateTime.Now >= ClientID_CACHEITEM.ExpiryDateTime Then
					' Clearing the stale handle makes the next call fail at the Nothing check
					' until a new handle is assigned.
					ClientID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			'QuoteByUID_CACHEITEM
			If fields.QuoteByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				If QuoteByUID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				If Not RENNONOR.DataLayer.DBUser_List.CacheExists(QuoteByUID_CACHEITEM.CacheItemID) Or DateTime.Now >= QuoteByUID_CACHEITEM.ExpiryDateTime Then
					QuoteByUID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			'QuoteStatusID_CACHEITEM
			If fields.QuoteStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				If QuoteStatusID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				If Not RENNONOR.DataLayer.QuoteStatus.CacheExists(QuoteStatusID_CACHEITEM.CacheItemID) Or DateTime.Now >= QuoteStatusID_CACHEITEM.ExpiryDateTime Then
					QuoteStatusID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			'ManufacturerID_CACHEITEM
			If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				If ManufacturerID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				If Not RENNONOR.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or DateTime.Now >= ManufacturerID_CACHEITEM.ExpiryDateTime Then
					ManufacturerID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			'VehicleModelID_CACHEITEM
			If fields.VehicleModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				If VehicleModelID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				If Not RENNONOR.DataLayer.VehicleModel.CacheExists(VehicleModelID_CACHEITEM.CacheItemID) Or DateTime.Now >= VehicleModelID_CACHEITEM.ExpiryDateTime Then
					VehicleModelID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			'CabTypeID_CACHEITEM
			If fields.CabTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				If CabTypeID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				If Not RENNONOR.DataLayer.CabType.CacheExists(CabTypeID_CACHEITEM.CacheItemID) Or DateTime.Now >= CabTypeID_CACHEITEM.ExpiryDateTime Then
					CabTypeID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			'BuildTypeID_CACHEITEM
			If fields.BuildTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				If BuildTypeID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				If Not RENNONOR.DataLayer.BuildType.CacheExists(BuildTypeID_CACHEITEM.CacheItemID) Or DateTime.Now >= BuildTypeID_CACHEITEM.ExpiryDateTime Then
					BuildTypeID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			'EndClientID_CACHEITEM
			If fields.EndClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

				If EndClientID_CACHEITEM Is Nothing Then Return False 'Reload Cache

				If Not RENNONOR.DataLayer.EndClient.CacheExists(EndClientID_CACHEITEM.CacheItemID) Or DateTime.Now >= EndClientID_CACHEITEM.ExpiryDateTime Then
					EndClientID_CACHEITEM = Nothing
					Return False 'Reload Cache
				End If

			End If

			Return True

		End Function


	End Module
End Namespace
