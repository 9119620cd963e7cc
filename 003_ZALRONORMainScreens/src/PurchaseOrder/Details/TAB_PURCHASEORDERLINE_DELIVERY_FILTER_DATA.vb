' Validates the cached delivery status list behind the delivery filter combo box on the given
' Fields, clearing the cached handle when it has expired or vanished so the list gets reloaded.
Namespace PurchaseOrder.Details

    Module TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA

#Region " Cache Item "

        Public Property DeliveryStatusID_CACHEITEM() As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

        Public Function IsValid(ByVal fields As Fields) As Boolean
            Dim valid As Boolean = True

            ' A filter combo that is not Enabled needs no list, so its cache can never make the
            ' result False.
            If fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If DeliveryStatusID_CACHEITEM Is Nothing Then
                    valid = False
                ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.DeliveryStatus.CacheExists(DeliveryStatusID_CACHEITEM.CacheItemID) Or DeliveryStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    DeliveryStatusID_CACHEITEM = Nothing
                    valid = False
                End If
            End If

            Return valid
        End Function

    End Module

End Namespace
