' Holds the cached product type lookup for the production list details filter panel and reports
' whether it can still be used. The cache is checked only when the product type combo box
' permission is a lookup list.
Imports RalnoRo.WinForms.Security
Namespace ProductionList.Details
Friend Module FILTER_PANEL_DATA
    Public Property ProductTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean
        If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.LookupList Then
            If ProductTypeID_CACHEITEM Is Nothing Then
                Return False
            End If
            ' An entry is stale if it has left the data layer cache or its expiry is now or past.
            ' The property is cleared so that later calls fail at the Nothing check.
            If (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID)) Or (ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ProductTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function
End Module
End Namespace
