' Holds the screen's cached query results as module-level state shared by every user of this
' module, and checks whether they are still usable.
Imports ZALRONOR.Common

Namespace QuoteToJob.Editor
Module SCREENDATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property JobByUIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        'Check whether the CacheItems are still valid.
        If CacheItem Is Nothing Then Return False
        ' A cache entry that no longer exists, or whose expiry time is now or earlier, is
        ' discarded and reported as invalid.
        If Not Helpers.RENNONOR.DataLayer.Quote_Editor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False
        ' The combo box cache is optional; when it is Nothing, only the quote cache decides.
        If JobByUIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Helpers.RENNONOR.DataLayer.DBUser_List.CacheExists(JobByUIDComboBox_CACHEITEM.CacheItemID) Or JobByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then JobByUIDComboBox_CACHEITEM = Nothing : Return False
        End If
        Return True

    End Function

End Module
End Namespace
