' Holds the module-wide cache items the stock move editor shares: the loaded current-stock row and
' the target location list, both written during DataBinder.RefreshControls.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Stock_Move.Editor
Module SCREENDATA

#Region " Database "

#Region " ScreenData "

  Property CacheItem As CacheItem
#End Region

#Region " ComboBox "

  Property ToStockLocationIDComboBox_CACHEITEM As CacheItem
#End Region

#End Region

#Region " Cache Functions "
  ''' <summary>
  ''' Returns False when the row cache is missing, or when either cache is gone from the data layer
  ''' or past its expiry, clearing that item. A missing combo cache on its own still counts as
  ''' valid.
  ''' </summary>
  Function IsValid() As Boolean

#Region " ScreenData "
    If CacheItem Is Nothing Then
      Return False
    Else
      If Not RENNONOR.DataLayer.Movement_CurrentStock.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If
    End If
#End Region

#Region " ComboBoxes "
    If ToStockLocationIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.StockLocation.CacheExists(ToStockLocationIDComboBox_CACHEITEM.CacheItemID) Or ToStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
        ToStockLocationIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If
#End Region

    Return True
  End Function
#End Region

End Module
End Namespace
