' Checks whether the module-level cached DBUserRole grid item can still be reused. It returns
' False when no item is held. It also returns False when the data layer no longer reports the
' item's CacheItemID or the item has expired.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Framework.Persistence
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Models
Imports ZALRONOR.Main.Screens.ConfigValuesList.List
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI

Namespace DBUserRole.List

Module Grid_DATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' Expiry counts at or before Date.Now, so an item whose ExpiryDateTime equals the current
        ' time is already stale; clearing it makes later calls fail fast at the Nothing check.
        If Not RENNONOR.DataLayer.DBUserRole.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module

End Namespace
