' Holds the cache handle for the stock allocation tab's purchase order filter combo and reports
' whether it is still usable. The check applies only when that combo's permission type is Data,
' and otherwise passes.
Imports ZALRONOR.Common.Helpers

Namespace JobProduct.Details
Friend Module TAB_STOCKALLOCATION_FILTER_DATA

#Region "JobProductTypes List Filter"

    Public Property PurchaseOrderID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

    Public Function IsValid(ByVal fields As Fields) As Boolean
        If fields.StockAllocation_PurchaseOrderIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If PurchaseOrderID_CACHEITEM Is Nothing Then Return False

            ' The handle fails if the by-job purchase order cache no longer holds it or its expiry
            ' is at or before now. It is then cleared, so validity stays False until it is
            ' replaced.
            If RENNONOR.DataLayer.PurchaseOrder_ByJob.CacheExists(PurchaseOrderID_CACHEITEM.CacheItemID) = False _
                Or PurchaseOrderID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                PurchaseOrderID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
