' Keeps the editor's cached quote item and an optional cached user-list item in module-wide
' properties. IsValid confirms each is still in its data-layer cache and not yet expired.
Imports ZALRONOR.Common.ViewModels
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Events

Namespace QuoteVersion.Editor
    Friend Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Property QuoteByUIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

#Region "Validate the Screen Data"

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheExists(CacheItem.CacheItemID) = False OrElse
               CacheItem.ExpiryDateTime <= Date.Now Then

                ' Clearing the stale reference makes every later call fail at the Nothing check
                ' until a new item is assigned.
                CacheItem = Nothing
                Return False
            End If

            ' The user-list cache is optional: when it is unset, it never fails validation.
            If QuoteByUIDComboBox_CACHEITEM IsNot Nothing Then

                If Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheExists(QuoteByUIDComboBox_CACHEITEM.CacheItemID) = False OrElse
                   QuoteByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    QuoteByUIDComboBox_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True

        End Function

#End Region

    End Module

End Namespace
