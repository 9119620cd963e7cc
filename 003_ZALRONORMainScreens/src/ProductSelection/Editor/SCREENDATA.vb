' Keeps module-level cache entries shared by the editor: one for product data and one for each
' combo box list. IsValid reports whether they can still be used. It checks the product entry
' first and then each list entry. The first failure clears only the failing entry and returns
' False.
Imports ZALRONOR.Common.DAL.Framework

Namespace ProductSelection.Editor

    ' --- CACHE ITEMS AND BUFFER PURPOSES --- 

    Module SCREENDATA

        Public Property CacheItem As CacheItem
        Public Property ClientIDComboBox_CACHEITEM As CacheItem
        Public Property EndClientIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean

            ' Checks if there is a cache
            If CacheItem Is Nothing Then
                Return False
            End If

            ' Checks if the cache is expired
            If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Product.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the entry means the next call fails at the Nothing check without a
                ' lookup.
                CacheItem = Nothing
                Return False
            End If


            ' A list entry that is Nothing counts as valid, so with a live product cache and no
            ' list entries IsValid returns True.
            If ClientIDComboBox_CACHEITEM IsNot Nothing Then
                If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or ClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If EndClientIDComboBox_CACHEITEM IsNot Nothing Then
                If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.EndClient.CacheExists(EndClientIDComboBox_CACHEITEM.CacheItemID) Or EndClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    EndClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module


End Namespace
