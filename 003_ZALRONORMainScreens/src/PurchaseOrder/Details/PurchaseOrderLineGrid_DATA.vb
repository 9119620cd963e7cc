' Keeps one module-wide cache handle for the purchase order line grid list and reports whether it
' is still usable.
Namespace PurchaseOrder.Details

    Module PurchaseOrderLineGrid_DATA

#Region " Cache Item "

        Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

        Public Function IsValid() As Boolean
            Dim valid As Boolean = True

            If CacheItem Is Nothing Then
                valid = False
            ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                valid = False
            End If

            Return valid
        End Function

    End Module

End Namespace
