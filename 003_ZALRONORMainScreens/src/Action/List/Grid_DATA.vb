' Keeps one cache item for the action grid. IsValid returns True only while that item is set,
' still present in its data-layer cache and not past its expiry time.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Classes
Imports RalnoRo.WinForms.Controls
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Action.List
Module Grid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.ContactLog_ActionList.CacheExists(CacheItem.CacheItemID) _
            OrElse CacheItem.ExpiryDateTime <= Now Then

            ' Clearing the item makes later calls return False at the Nothing check.
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
