' Keeps module-level cache items for the return-to-stock grid and its stock-location lookup, and
' decides whether they can be reused. The grid item must exist, still be present in its cache and
' not be expired. The stock-location item is optional, but when it is set it must pass the same
' test. Any stale item is set to Nothing before False is returned.
Imports System
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms
Imports Telerik.WinControls.UI

Namespace ReturnToStockList.Details
    Friend Module ProductionListItem_ReturnToStockGrid_DATA

        Public Property CacheItem() As Common.DAL.Framework.CacheItem

        Public Property StockLocationID_CACHEITEM() As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            ' With no grid item there is nothing to reuse, so the stock-location item is not
            ' examined.
            If (CacheItem Is Nothing) Then
                Return False
            ElseIf (Not DataLayer.ProductionListItem_ReturnToStock.CacheExists(CacheItem.CacheItemID)) _
                Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then ' current cache item is out of date
                CacheItem = Nothing
                Return False
            Else
                ' An unset stock-location item never fails validation. Only one that was set and
                ' has since gone stale fails.
                If StockLocationID_CACHEITEM IsNot Nothing Then
                    If (Not DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID)) _
                        Or (StockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                        StockLocationID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
                Return True
            End If
        End Function

    End Module
End Namespace
