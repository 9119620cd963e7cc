Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Security

Namespace ProductSelection.Details

    ''' <summary>
    ''' Validates the cached product type list behind the grid's filter combo box.
    ''' </summary>
    Friend Module TAB_PRODUCTSELECTIONITEM_FILTER_DATA
        Public Property ProductTypeID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean
            ' The cache entry is required only while the filter combo box is Locked. Under any
            ' other permission this returns True without looking at the cache.
            If fields.ProductSelectionItem_ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Locked Then
                If ProductTypeID_CACHEITEM Is Nothing Then
                    Return False
                End If
                ' An entry that is missing from the ProductType cache or expired is set to
                ' Nothing, so a later call fails at the Nothing check.
                If Not DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module
End Namespace
