' Keeps one module-wide cache handle for the credit line grid and reports whether that cached data
' can still be reused.
Namespace PurchaseOrder.Details

    Module PurchaseOrderCreditLineGrid_DATA

#Region " Cache Item "

        Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

        Public Function IsValid() As Boolean
            Dim valid As Boolean = True

            If CacheItem Is Nothing Then
                valid = False
            ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                valid = False
            End If

            Return valid
        End Function

    End Module

End Namespace
