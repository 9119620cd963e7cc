' Keeps the editor's cached purchase-order-line delivery entry and its delivery stock location
' combo box entry as module-wide state. IsValid checks each entry against its data-layer cache and
' its expiry time, and clears any stale entry.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports RalnoRo.WinForms

Namespace PurchaseOrderLine_Delivery.Editor
Module SCREENDATA

    Property CacheItem As CacheItem

    Property DeliveryStockLocationIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean

        If CacheItem Is Nothing Then

            Return False

        Else

            ' A cache that no longer exists, or an expiry at or before now, fails validation;
            ' clearing CacheItem makes later calls stop at the Nothing check.
            If Not Global.ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then

                CacheItem = Nothing

                Return False

            End If

            ' The combo box entry is optional: Nothing here still lets validation pass.
            If Not DeliveryStockLocationIDComboBox_CACHEITEM Is Nothing Then

                If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(DeliveryStockLocationIDComboBox_CACHEITEM.CacheItemID) Or DeliveryStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    DeliveryStockLocationIDComboBox_CACHEITEM = Nothing

                    Return False

                End If

            End If

            Return True

        End If

    End Function

End Module
End Namespace
