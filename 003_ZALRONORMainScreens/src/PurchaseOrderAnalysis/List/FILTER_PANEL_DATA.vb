' Module-level cache handles for four filter combo boxes, which IsValid checks before their stored
' value lists can be reused. For each combo box whose current permission type is ValueList, the
' matching handle must be set, its cache must still exist in the data layer, and it must not have
' expired. Otherwise IsValid returns False. Checks run in the order supplier, product type,
' product, order status, and stop at the first failure, so handles after that one are left
' untouched.
Option Strict On
Option Explicit On
Option Infer Off

Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls
Imports ZALRONOR.Common.Helpers

Namespace PurchaseOrderAnalysis.List

    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' These are shared state for as long as the module lives. IsValid never assigns a new
        ''' handle here; it only reads one or resets it to Nothing.
        ''' </summary>
        Public Property SupplierID_CACHEITEM As DAL.Framework.CacheItem
        Public Property ProductTypeID_CACHEITEM As DAL.Framework.CacheItem
        Public Property ProductID_CACHEITEM As DAL.Framework.CacheItem
        Public Property OrderStatusID_CACHEITEM As DAL.Framework.CacheItem

        ''' <summary>
        ''' A combo box with any other permission type skips its check. If none of the four is
        ''' ValueList, the function returns True without touching any handle.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean


            If fields.SupplierIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ValueList Then
                If SupplierID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' Either a missing cache entry or an expiry time at or before now makes the
                    ' handle stale. For example, an item that expires at 10:00 is already rejected
                    ' at exactly 10:00.
                    If Not RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) Or SupplierID_CACHEITEM.ExpiryDateTime <= Now Then
                        ' Clearing the handle makes later calls fail at the Nothing check without
                        ' asking the data layer again.
                        SupplierID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ValueList Then
                If ProductTypeID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Now Then
                        ProductTypeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            If fields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ValueList Then
                If ProductID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= Now Then
                        ProductID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            If fields.OrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ValueList Then
                If OrderStatusID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.OrderStatus.CacheExists(OrderStatusID_CACHEITEM.CacheItemID) Or OrderStatusID_CACHEITEM.ExpiryDateTime <= Now Then
                        OrderStatusID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            ' Reached only when every ValueList combo box has a live handle.
            Return True

        End Function

    End Module

End Namespace
