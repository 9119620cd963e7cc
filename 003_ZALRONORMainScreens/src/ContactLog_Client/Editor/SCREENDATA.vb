' Keeps module-wide cache handles for a contact log editor screen and the lists behind its five
' combo boxes, shared by every caller in the assembly. IsValid checks the main handle first and
' then each combo handle in a fixed order. The first handle whose cache entry is gone or whose
' expiry has passed is set to Nothing and makes the call return False, so the handles after it go
' unchecked until the next call.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace ContactLog_Client.Editor
Friend Module SCREENDATA
  Public Property CacheItem As CacheItem
  Public Property ActionByUIDComboBox_CACHEITEM As CacheItem
  Public Property ActionPriorityIDComboBox_CACHEITEM As CacheItem
  Public Property AddedByUIDComboBox_CACHEITEM As CacheItem
  Public Property CompletedByUIDComboBox_CACHEITEM As CacheItem
  Public Property ContactIDComboBox_CACHEITEM As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    ' Or does not short-circuit, so the expiry is read even when the cache entry is missing, and
    ' an expiry equal to the current time already counts as expired.
    If Not DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
    ' A combo handle left at Nothing is skipped rather than failing the check, and three of these
    ' handles are checked against the DBUser_List cache.
    If ActionByUIDComboBox_CACHEITEM IsNot Nothing AndAlso _
      (Not DataLayer.DBUser_List.CacheExists(ActionByUIDComboBox_CACHEITEM.CacheItemID) Or ActionByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
      ActionByUIDComboBox_CACHEITEM = Nothing
      Return False
    End If
    If ActionPriorityIDComboBox_CACHEITEM IsNot Nothing AndAlso _
      (Not DataLayer.ActionPriority.CacheExists(ActionPriorityIDComboBox_CACHEITEM.CacheItemID) Or ActionPriorityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
      ActionPriorityIDComboBox_CACHEITEM = Nothing
      Return False
    End If
    If AddedByUIDComboBox_CACHEITEM IsNot Nothing AndAlso _
      (Not DataLayer.DBUser_List.CacheExists(AddedByUIDComboBox_CACHEITEM.CacheItemID) Or AddedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
      AddedByUIDComboBox_CACHEITEM = Nothing
      Return False
    End If
    If CompletedByUIDComboBox_CACHEITEM IsNot Nothing AndAlso _
      (Not DataLayer.DBUser_List.CacheExists(CompletedByUIDComboBox_CACHEITEM.CacheItemID) Or CompletedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
      CompletedByUIDComboBox_CACHEITEM = Nothing
      Return False
    End If
    If ContactIDComboBox_CACHEITEM IsNot Nothing AndAlso _
      (Not DataLayer.Contact_SimpleList.CacheExists(ContactIDComboBox_CACHEITEM.CacheItemID) Or ContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
      ContactIDComboBox_CACHEITEM = Nothing
      Return False
    End If
    Return True
  End Function

End Module
End Namespace
