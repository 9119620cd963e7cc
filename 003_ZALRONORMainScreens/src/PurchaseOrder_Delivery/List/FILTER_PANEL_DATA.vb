' Holds the shared supplier-list cache item behind the supplier filter combo box and reports
' whether it is still usable, checking it only when the user has Full permission.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers


Namespace PurchaseOrder_Delivery.List
    Friend Module FILTER_PANEL_DATA

        Public Property SupplierID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            If fields.SupplierIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                If SupplierID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' An item missing from the data store or at or past its expiry is cleared
                    ' here, so later calls return False straight away.
                    If Not DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) Or SupplierID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        SupplierID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            Return True
        End Function

    End Module

End Namespace
