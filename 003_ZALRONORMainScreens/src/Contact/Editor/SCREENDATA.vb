' Holds module-wide cache handles for the contact editor and checks they are still usable,
' dropping any that are gone or expired.
Namespace Contact.Editor
Module SCREENDATA

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property TitleIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' Or does not short-circuit, so ExpiryDateTime is read even when CacheExists is False;
            ' an expiry equal to now counts as expired.
            If Not Common.Helpers.RENNONOR.DataLayer.Contact.CacheExists(CacheItem.CacheItemID) _
           Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' The title cache is optional: when unset it does not make the data invalid.
            If TitleIDComboBox_CACHEITEM IsNot Nothing Then

                If Not Common.Helpers.RENNONOR.DataLayer.Title.CacheExists(TitleIDComboBox_CACHEITEM.CacheItemID) _
               Or TitleIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    TitleIDComboBox_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True

        End Function

End Module
End Namespace
