' Keeps the cached contact list behind the contact-log filter combo box, and checks that the cache
' still exists and has not expired only while that combo box is editable.
Namespace Supplier.Details
Module TAB_CONTACTLOG_FILTER_DATA
  Public Property ContactID_CACHEITEM as ZALRONOR.Common.DAL.Framework.CacheItem

  Public Function IsValid(fields as Fields) As Boolean
    
    ' Any permission other than ReadWrite skips the cache check and reports valid.
    If fields.ContactLog_ContactIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
      If _ContactID_CACHEITEM Is Nothing Then
        Return False
      ElseIf (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheExists(ContactID_CACHEITEM.CacheItemID)) _
         Or DateTime.Compare(ContactID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
        'Some sort of issue with the cache, mark it invalid and tell our client
        _ContactID_CACHEITEM = nothing
        Return False
      End If
    End If
    Return True

  End Function
End Module
End Namespace
