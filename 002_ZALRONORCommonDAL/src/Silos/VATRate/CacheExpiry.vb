' Clears every cached VAT rate result after a save or a delete, so the next Get call fetches fresh
' rows.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.VATRate
  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

      RENNONOR.DataLayer.VATRate.CacheItemList.Clear()

    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()

      RENNONOR.DataLayer.VATRate.CacheItemList.Clear()

    End Sub

  End Class
End Namespace
