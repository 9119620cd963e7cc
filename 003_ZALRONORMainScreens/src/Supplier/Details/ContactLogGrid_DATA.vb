Namespace Supplier.Details
Module ContactLogGrid_DATA
  Public Property CacheItem as ZALRONOR.Common.DAL.Framework.CacheItem 

  ''' <summary>
  ''' Same rule for the contact log cache: it must exist and expire after now, and a failed check
  ''' clears it.
  ''' </summary>
  Public Function IsValid() As Boolean

    If _CacheItem Is Nothing Then
      Return False
    ElseIf (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID)) _
      Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
      'Some sort of issue with the cache, mark it invalid and tell our client
      _CacheItem = Nothing
      Return False
    Else
      Return True
    End If

  End Function
End Module
End Namespace
