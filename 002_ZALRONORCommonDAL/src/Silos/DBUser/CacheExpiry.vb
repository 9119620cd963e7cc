' Both subs run the same ten Clear calls on shared static silo lists, and nothing else, so a save
' and a delete expire exactly the same caches. A silo added to one sub should be added to the
' other to keep the two paths alike.
Imports ZALRONOR.Common.Helpers

Namespace Silos.DBUser

  ''' <summary>
  ''' Clears the cached user lists and the permission and SQL login lists built from users, so none
  ''' serves rows from before a user save or delete.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Each Clear empties the whole list, whichever user changed, so every cached entry in these
    ''' silos is dropped, not only the changed user's.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_ByUserName.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
      RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
      RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Same lists in the same order as the save path.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_ByUserName.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
      RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
      RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
