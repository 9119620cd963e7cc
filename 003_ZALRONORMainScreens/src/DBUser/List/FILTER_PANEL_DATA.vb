' Reports whether the cached user-role item behind the role filter combo box is usable. This check
' is enforced only when the combo has full permission; any other permission level counts as valid.
Option Explicit On
Option Strict On

Namespace DBUser.List
	Module FILTER_PANEL_DATA
		Public Property UserRoleID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

		Public Function IsValid(fields As Fields) As Boolean
			If fields.UserRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
				If UserRoleID_CACHEITEM Is Nothing Then
					Return False
				End If
				' Or does not short-circuit, so both tests always run. An entry missing from the
				' data-layer cache, or one whose expiry is now or earlier, is dropped and reported
				' invalid.
				If ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DBUserRole.CacheExists(UserRoleID_CACHEITEM.CacheItemID) = False Or UserRoleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					UserRoleID_CACHEITEM = Nothing
					Return False
				End If
			End If
			Return True
		End Function
	End Module
End Namespace
