' Keeps one cache handle for each of the client, job and product type filter combo boxes and
' reports whether the cached lists behind them are still usable. IsValid checks the combos in that
' order, and only those whose current permission type is Data; the rest are skipped. The first
' missing, evicted or expired handle ends the check with False, so combos after it go unchecked. A
' stale handle is set to Nothing before returning, so later calls also fail until a new handle is
' assigned.
Imports ZALRONOR.Common.Helpers

Namespace JobProduct.Details
Friend Module FILTER_PANEL_DATA

    Public Property ClientID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property JobID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ProductTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid(ByVal fields As Fields) As Boolean
        If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If ClientID_CACHEITEM Is Nothing Then Return False

            ' Or evaluates both sides, which is harmless here because the handle was just checked
            ' for Nothing. An expiry equal to Date.Now counts as stale.
            If RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) = False _
                Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If JobID_CACHEITEM Is Nothing Then Return False

            If RENNONOR.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID) = False _
                Or JobID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                JobID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Like the two blocks above, but the cache is looked up through ProductType, not a
        ' simple-list class.
        If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If ProductTypeID_CACHEITEM Is Nothing Then Return False

            If RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False _
                Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
