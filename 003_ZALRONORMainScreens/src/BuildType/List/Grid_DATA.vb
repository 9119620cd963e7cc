' Holds a module-wide cache item for the build type list and reports whether it is still usable.
Imports ZALRONOR.Common.DAL.Framework

Namespace BuildType.List
    Module Grid_DATA
        Public Property [CacheItem] As CacheItem

        Public Function IsValid() As Boolean
            If [CacheItem] Is Nothing Then Return False

            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.BuildType.CacheExists([CacheItem].CacheItemID) Or [CacheItem].ExpiryDateTime <= Date.Now Then
                ' Once cleared, later calls return False at the Nothing check without querying the
                ' cache again.
                [CacheItem] = Nothing
                Return False
            End If

            Return True
        End Function

    End Module
End Namespace
