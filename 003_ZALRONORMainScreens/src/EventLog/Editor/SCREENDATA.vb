' Holds one CacheItem shared by every Event Log editor. IsValid returns False and clears the item
' when it is missing, no longer in the data layer cache, or expired.
Imports ZALRONOR.Common

Namespace EventLog.Editor
Module SCREENDATA

  Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean
    If SCREENDATA.CacheItem Is Nothing Then
      Return False
    ElseIf Helpers.RENNONOR.DataLayer.EventLog.CacheExists(SCREENDATA.CacheItem.CacheItemID) = False _
            Or SCREENDATA.CacheItem.ExpiryDateTime <= DateTime.Now Then
      SCREENDATA.CacheItem = Nothing
      Return False
    End If
    Return True
  End Function

End Module
End Namespace
