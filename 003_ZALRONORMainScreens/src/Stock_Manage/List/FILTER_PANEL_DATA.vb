Option Infer On
Option Strict On
Option Explicit On

Namespace Stock_Manage.List
    Friend Module FILTER_PANEL_DATA

        Public Property StockLocationID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ProductTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ProductID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem


        ''' <summary>
        ''' Only filter lists whose combo box permission is Filtered are checked. If none are, this
        ''' returns True without looking at any cache item.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' If we don't have a cache item then we definintiely aren't valid.

            If fields.StockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Filtered Then
                ' Checks run in the order stock location, product type, product and stop at the
                ' first failure. A stale item further down stays set until a later call reaches
                ' it.
                If StockLocationID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Check to see if the cache item is still valid
                If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID)) Or
                     (StockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ' The item is no longer in the cache or has expired
                    ' We need to invalidate the cache item.
                    StockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Filtered Then
                If ProductTypeID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Check to see if the cache item is still valid
                If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID)) Or
                     (ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ' The item is no longer in the cache or has expired
                    ' We need to invalidate the cache item.
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Filtered Then
                If ProductID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Check to see if the cache item is still valid
                If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID)) Or
                     (ProductID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ' The item is no longer in the cache or has expired
                    ' We need to invalidate the cache item.
                    ProductID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every checked cache item is still in its cache and expires after
            ' now.
            Return True
        End Function

    End Module

End Namespace
