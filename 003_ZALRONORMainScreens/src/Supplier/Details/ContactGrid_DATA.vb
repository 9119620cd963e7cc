Namespace Supplier.Details
Module ContactGrid_DATA
  Public Property CacheItem as ZALRONOR.Common.DAL.Framework.CacheItem 

  ''' <summary>
  ''' Valid only while the contact cache entry exists and expires after now; a failed check clears
  ''' it so later calls fail straight away.
  ''' </summary>
  Public Function IsValid() As Boolean

    If _CacheItem Is Nothing Then
      Return False
    ElseIf (Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Contact.CacheExists(CacheItem.CacheItemID)) _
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
