' Checks whether cached lookup data for the product type and product filter combo boxes can still
' be used. Only combo boxes whose permission is ShowDefaultItem are checked. Each of those needs
' its cache item to be set, still present in its data layer cache and not yet expired.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Stock_Total.List
	Friend Module FILTER_PANEL_DATA

#Region "Cache Item"
		Public Property ProductTypeID_CACHEITEM() As CacheItem
		Public Property ProductID_CACHEITEM() As CacheItem

		Public Function IsValid(ByVal fields As Fields) As Boolean
				If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ShowDefaultItem Then
					If ProductTypeID_CACHEITEM Is Nothing Then
						Return False
					Else
						' An item whose expiry equals the current time counts as expired. Clearing
						' it makes later calls return False at the Nothing check until a new item
						' is assigned.
						If (Not (DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID)) OrElse (ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
							ProductTypeID_CACHEITEM = Nothing
							Return False
						End If
					End If
				End If
				If fields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ShowDefaultItem Then
					If ProductID_CACHEITEM Is Nothing Then
						Return False
					Else
						If (Not (DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID)) OrElse (ProductID_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
							ProductID_CACHEITEM = Nothing
							Return False
						End If
					End If
				End If
				Return True
		End Function

#End Region

	End Module
End Namespace
