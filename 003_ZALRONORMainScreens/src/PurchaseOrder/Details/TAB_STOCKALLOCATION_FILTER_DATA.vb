' Validates the two cached lookup lists, jobs for this purchase order and products, that feed the
' stock allocation filter combos on the given Fields. Each list is checked only while its combo is
' Enabled, and any stale handle is cleared.
Namespace PurchaseOrder.Details

    Module TAB_STOCKALLOCATION_FILTER_DATA

#Region " Cache Item "

        Public Property JobID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ProductID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

        Public Function IsValid(ByVal fields As Fields) As Boolean
            Dim valid As Boolean = True

            ' There is no early return, so if the job handle has expired and the product handle is
            ' gone from the cache, one call clears both and returns False.
            If fields.StockAllocation_JobIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If JobID_CACHEITEM Is Nothing Then
                    valid = False
                ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Job_ByPurchaseOrder.CacheExists(JobID_CACHEITEM.CacheItemID) Or JobID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    JobID_CACHEITEM = Nothing
                    valid = False
                End If
            End If

            ' This check runs whatever the job check above decided.
            If fields.StockAllocation_ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If ProductID_CACHEITEM Is Nothing Then
                    valid = False
                ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductID_CACHEITEM = Nothing
                    valid = False
                End If
            End If

            Return valid
        End Function

    End Module

End Namespace
