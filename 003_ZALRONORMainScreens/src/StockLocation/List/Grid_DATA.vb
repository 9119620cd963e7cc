' Holds the cached stock-location list data for the screen and decides whether it can still be
' used, along with a filter-panel check and default spawn parameters. Callers should check IsValid
' before reading CacheItem, because IsValid clears it once it goes stale.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer
Imports ZALRONOR.Main.Screens.StockLocation.List
Imports RalnoRo.WinForms.Controls.DataGrid
Imports RalnoRo.WinForms.Data.Caching.Framework
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Data
Namespace StockLocation.List
    Module Grid_DATA
        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' A cache entry is stale if the data layer no longer holds it or its expiry time has
            ' passed; "Or" evaluates both conditions.
            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(CacheItem.CacheItemID) _
               Or CacheItem.ExpiryDateTime <= Date.Now Then

                ' Clearing the item makes later calls return False at the first check.
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
    Module FILTER_PANEL_DATA
        Public Function IsValid(fields As Fields) As Boolean
            ' Every field set is accepted.
            Return True
        End Function
    End Module
    Public Class SpawnParameters
        Implements ISpawnParameters
        Sub New()
            ' A new instance reports no spawn call value.
            HasSpawnCallValue = False
        End Sub
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    End Class
End Namespace
