' Cache shared by every use of this editor, because a Module holds one copy of its members.
' IsValid returns False, and drops stale items, when the record item is missing, no longer in the
' data-layer cache or expired. The lookup item only counts once it has been loaded.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace DBUserRoleSecurity.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem
    '-- Store all of the Lookup ComboBox CacheItems here... --
    Public Property PermissionTypeIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        ElseIf Not RENNONOR.DataLayer.DBUserRoleSecurity.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            SCREENDATA.CacheItem = Nothing
            Return False
        ElseIf PermissionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.PermissionType.CacheExists(PermissionTypeIDComboBox_CACHEITEM.CacheItemID) OrElse PermissionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            SCREENDATA.PermissionTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        Return True

    End Function

End Module
End Namespace
