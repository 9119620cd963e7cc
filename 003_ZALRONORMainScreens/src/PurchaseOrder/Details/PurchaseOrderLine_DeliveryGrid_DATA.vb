' Keeps one module-wide cache handle for the delivery list grid and says whether that cached data
' is still usable.
Namespace PurchaseOrder.Details

    Module PurchaseOrderLine_DeliveryGrid_DATA

#Region " Cache Item "

        Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

        Public Function IsValid() As Boolean
            Dim valid As Boolean = True

            If CacheItem Is Nothing Then
                valid = False
            ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                valid = False
            End If

            Return valid
        End Function

    End Module

End Namespace
