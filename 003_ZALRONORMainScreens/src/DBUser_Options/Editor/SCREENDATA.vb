' Keeps one module-wide cache item for the editor and reports whether it is still usable. It
' discards the item once the data layer no longer holds it or its expiry time has passed.
Imports ZALRONOR.Common.Helpers

Namespace DBUser_Options.Editor
'--------------------------------------------------------------------------------------------------------------------
Friend Module SCREENDATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' An expiry equal to the current time counts as expired. After the reset below, later
        ' calls stop at the Nothing check.
        If Not RENNONOR.DataLayer.DBUser.CacheExists(CacheItem.CacheItemID) _
            OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then

            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
'--------------------------------------------------------------------------------------------------------------------
End Namespace
