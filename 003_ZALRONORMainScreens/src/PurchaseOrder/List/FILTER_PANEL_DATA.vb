' Keeps the cache entries behind the purchase order list's three filter combo boxes and decides
' whether they can still be reused. IsValid checks the entries in turn, but only for a combo whose
' current permission type is None. It clears any entry whose cache is gone or expired and stops at
' the first failure.
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrder.List
    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Each property stays Nothing until set elsewhere, and IsValid resets it to Nothing once
        ''' its cache is missing or expired.
        ''' </summary>
        Public Property SupplierID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property PurchaseByUID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property OrderStatusID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' A combo with any other permission type skips its check entirely, so a Nothing entry
            ' there does not make the result False.
            If fields.SupplierIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.None Then
                If SupplierID_CACHEITEM Is Nothing Then Return False

                ' Or, not OrElse, so CacheExists is called and the expiry is read even when one
                ' side already decides; an expiry equal to now counts as expired.
                If Not RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) Or
                        SupplierID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    SupplierID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.PurchaseByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.None Then
                If PurchaseByUID_CACHEITEM Is Nothing Then Return False

                If Not RENNONOR.DataLayer.DBUser_List.CacheExists(PurchaseByUID_CACHEITEM.CacheItemID) Or
                        PurchaseByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    PurchaseByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.OrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.None Then
                If OrderStatusID_CACHEITEM Is Nothing Then Return False

                If Not RENNONOR.DataLayer.OrderStatus.CacheExists(OrderStatusID_CACHEITEM.CacheItemID) Or
                        OrderStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    OrderStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached when every combo with permission None had a live entry, or when no combo had
            ' permission None.
            Return True
        End Function

    End Module
End Namespace
