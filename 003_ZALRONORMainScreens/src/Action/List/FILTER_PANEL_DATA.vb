' Holds one cache item for each of four filter combo box data sources and checks whether they are
' still usable. IsValid tests the combo boxes in a fixed order. Only a combo box whose permission
' type is Whitelist needs a cache item. That item must be set, still reported by its own
' data-layer cache and not past its expiry time. A stale item is cleared before returning False,
' and the checks stop at the first failure.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Classes
Imports RalnoRo.WinForms.Controls
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Action.List

Module FILTER_PANEL_DATA

    Public Property ActionFilterID_CACHEITEM As CacheItem
    Public Property ActionByUID_CACHEITEM As CacheItem
    Public Property ClientID_CACHEITEM As CacheItem
    Public Property SupplierID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean
        ' Other permission types skip this block, so an unset or expired ActionFilterID_CACHEITEM
        ' does not affect the result.
        If fields.ActionFilterIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Whitelist Then

            If ActionFilterID_CACHEITEM Is Nothing Then Return False
            ' Expiry uses <= Now, so an item whose expiry time equals the current time already
            ' counts as expired.
            If Not RENNONOR.DataLayer.ActionFilter.CacheExists(ActionFilterID_CACHEITEM.CacheItemID) _
                OrElse ActionFilterID_CACHEITEM.ExpiryDateTime <= Now Then

                ' Once cleared, a later call fails at the Nothing check without asking the data
                ' layer again.
                ActionFilterID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ActionByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Whitelist Then

            If ActionByUID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.DBUser_List.CacheExists(ActionByUID_CACHEITEM.CacheItemID) _
                OrElse ActionByUID_CACHEITEM.ExpiryDateTime <= Now Then

                ActionByUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Whitelist Then

            If ClientID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) _
                OrElse ClientID_CACHEITEM.ExpiryDateTime <= Now Then

                ClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.SupplierIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Whitelist Then

            If SupplierID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) _
                OrElse SupplierID_CACHEITEM.ExpiryDateTime <= Now Then

                SupplierID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' This is reached only when every Whitelist combo box passed. A stale item after an
        ' earlier failure stays set until a later call reaches it.
        Return True
    End Function

End Module

End Namespace
