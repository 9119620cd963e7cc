Imports ZALRONOR.Common.Helpers

Namespace Silos.ClientType

  ''' <summary>
  ''' Clears the client type cache and the client caches whose rows carry the client type, so none
  ''' of them serves data from before a save or delete.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Keep this list in step with ExpireDeleteRelatedCache; the two are identical.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      RENNONOR.DataLayer.ClientType.CacheItemList.Clear()
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' Same caches as ExpireSaveRelatedCache. A cache added to one list belongs in the other too.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

      RENNONOR.DataLayer.ClientType.CacheItemList.Clear()
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
