' Holds the purchase order grid's cache entry; IsValid reports whether it is set, still cached and
' unexpired, and clears it otherwise.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Binding

Namespace PurchaseOrder.List
    Friend Module Grid_DATA

        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If Not RENNONOR.DataLayer.PurchaseOrder_List.CacheExists(CacheItem.CacheItemID) Or
                CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing it makes the next call return False at once.
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module
End Namespace
