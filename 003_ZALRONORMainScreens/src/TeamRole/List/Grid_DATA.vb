' Keeps one module-level cache entry for the team role list and reports whether it can still be
' used.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace TeamRole.List

Module Grid_DATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If
        ' If the cache is gone or has expired, CacheItem is cleared, so later calls return False
        ' at the first check.
        If Not RENNONOR.DataLayer.TeamRole.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True

    End Function

End Module

End Namespace
