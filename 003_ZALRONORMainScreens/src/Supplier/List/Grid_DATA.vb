' Holds the supplier list grid's cache item and reports whether it is still usable: set, known to
' the data layer's cache, and not yet expired.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Entities.BusinessObjects
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Utilities

Namespace Supplier.List

    Friend Module Grid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' An expiry time equal to the current time counts as expired.
            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheExists(CacheItem.CacheItemID) Or _
                Not CacheItem.ExpiryDateTime > DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function


    End Module

End Namespace
