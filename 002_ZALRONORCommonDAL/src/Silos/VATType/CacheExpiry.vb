' Empties the cached VAT rate and VAT type results held by RENNONOR.DataLayer; saves and deletes
' of VAT types run the same two clears.
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.VATType
    Public Class CacheExpiry
        Public Shared Sub ExpireSaveRelatedCache()

            RENNONOR.DataLayer.VATRate.CacheItemList.Clear()

            RENNONOR.DataLayer.VATType.CacheItemList.Clear()

        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()

            RENNONOR.DataLayer.VATRate.CacheItemList.Clear()

            RENNONOR.DataLayer.VATType.CacheItemList.Clear()

        End Sub
    End Class
End Namespace
