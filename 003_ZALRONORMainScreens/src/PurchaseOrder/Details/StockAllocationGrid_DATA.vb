' Keeps the shared cache handle for the stock allocation grid; IsValid returns False and drops the
' handle when it is missing, gone from the data layer, or expired.
Namespace PurchaseOrder.Details
    Module StockAllocationGrid_DATA

#Region " Cache Item "

        Public Property CacheItem() As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region
        Public Function IsValid() As Boolean
            Dim valid As Boolean = True

            If CacheItem Is Nothing Then
                valid = False
            ElseIf Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockAllocation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                valid = False
            End If

            Return valid
        End Function

    End Module
End Namespace
