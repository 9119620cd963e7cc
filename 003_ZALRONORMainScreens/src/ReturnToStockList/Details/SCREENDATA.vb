' Holds the shared production-list cache item for the details screen and reports whether it is
' still usable. It is usable only while it exists in the data-layer cache and has not expired.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.UI.Interfaces

Namespace ReturnToStockList.Details
    Friend Module SCREENDATA

        Public Property CacheItem() As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then
                Return False
            ElseIf (Not DataLayer.ProductionList.CacheExists(CacheItem.CacheItemID)) _
                Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then ' current cache item is out of date
                ' After clearing, the next call returns False at the first check without querying
                ' the data layer.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module
End Namespace
