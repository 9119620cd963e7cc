Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.DAL.Framework

Namespace ProductSelection.Details

    ''' <summary>
    ''' Holds the screen's main cached data and its two combo box lookup entries, and validates them
    ''' in order: main entry, client list, end client list. The main entry is required. A lookup
    ''' entry that is Nothing is skipped, while a lookup entry that is gone or expired is set to
    ''' Nothing and ends the check with False.
    ''' </summary>
    Friend Module SCREENDATA
        ''' <summary>   Caches the screen's UI Dataset. </summary>
        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ClientIDComboBox_CACHEITEM As CacheItem
        Public Property EndClientIDComboBox_CACHEITEM As CacheItem

        ''' <summary>   Determines is the UI Dataset Is Ok. </summary>
        ''' <returns>   <c>true</c> if the UI Dataset is Still Valid, <c>false</c> otherwise. </returns>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' A missing Product cache entry or an expiry at or before now both count as invalid,
            ' and the stored reference is dropped.
            If Not DataLayer.Product.CacheExists(CacheItem.CacheItemID) Or
               CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' If this entry fails, the end client entry is not examined on this call.
            If ClientIDComboBox_CACHEITEM IsNot Nothing Then
                If Not DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or
                    ClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If EndClientIDComboBox_CACHEITEM IsNot Nothing Then
                If Not DataLayer.EndClient.CacheExists(EndClientIDComboBox_CACHEITEM.CacheItemID) Or
                    EndClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    EndClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function
    End Module
End Namespace
