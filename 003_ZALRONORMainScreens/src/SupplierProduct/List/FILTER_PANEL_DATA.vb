' Tracks the cache entries behind the supplier, product type and product filter lists and tells
' the caller whether those entries can still be used. The three handles are module-level, so a
' single copy is shared by every caller in the process. IsValid checks them in a fixed order:
' supplier, then product type, then product. It returns False at the first failure and clears only
' the handle that failed, so any handles after it stay untouched until a later call.
Option Explicit On
Option Strict On
Option Infer Off

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Framework.Cache
Imports ZALRONOR.Common.DAL.Framework.Search
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports ZALRONOR.Common.DataRows
Imports ZALRONOR.Common.DataViews
Imports ZALRONOR.Common.Helpers


Namespace SupplierProduct.List

    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Assigned outside this module once the list is cached. IsValid resets it to Nothing when
        ''' its cache entry is gone or expired, and the caller must then reload the list and assign
        ''' it again.
        ''' </summary>
        Public Property SupplierID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductID_CACHEITEM As CacheItem

#Region "Validation Function"

        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' A combo box without full access is skipped, so its handle may be Nothing while the
            ' panel still counts as valid.
            If fields.SupplierIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                If SupplierID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' The entry is live only if the cache still holds its ID and Date.Compare is
                    ' strictly positive. For example, an expiry equal to Date.Now already fails.
                    If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) _
                            And Date.Compare(SupplierID_CACHEITEM.ExpiryDateTime, Date.Now) > 0) Then
                        SupplierID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                If ProductTypeID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) _
                            And Date.Compare(ProductTypeID_CACHEITEM.ExpiryDateTime, Date.Now) > 0) Then
                        ProductTypeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            If fields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                If ProductID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not (ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) _
                            And Date.Compare(ProductID_CACHEITEM.ExpiryDateTime, Date.Now) > 0) Then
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
