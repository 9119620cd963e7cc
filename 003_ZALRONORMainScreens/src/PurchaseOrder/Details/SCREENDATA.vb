' Tracks the cached purchase order record for the details screen as shared module state and tests
' it before each reuse.
Namespace PurchaseOrder.Details

    Module SCREENDATA

        Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            Dim valid As Boolean = True

            ' Nothing here means no data has been cached yet, so there is nothing to check.
            If CacheItem Is Nothing Then
                valid = False
            ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                valid = False
            End If

            Return valid
        End Function

    End Module

End Namespace
