Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace QuoteCopy.Editor
''' <summary>
''' Module state is shared by every use of this screen, so all of them see one set of cache items.
''' </summary>
Module SCREENDATA

#Region "Properties"

    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

#Region "ComboBox Data"

    Public Property ClientIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property QuoteByUIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ClientContactIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Stops at the first stale item, clears only that item and returns False. Later items are not
    ''' checked on that call. A combo cache item that is still Nothing does not make the data
    ''' invalid.
    ''' </summary>
    Public Function IsValid() As Boolean

        'Return False if Cache item is Nothing
        If CacheItem Is Nothing Then Return False

        'Return False if the Quote has not been Cached or is past the expiry date
        If Not DataLayer.Quote_Editor.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the item makes later calls return False at the Nothing check. An expiry
            ' equal to Now counts as expired.
            CacheItem = Nothing
            Return False
        End If

        'Return False if the ComboBox CacheItem is not Nothing AND if it's not been Cached or Is past the expiry date
        If ClientIDComboBox_CACHEITEM IsNot Nothing Then
            If Not DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) OrElse ClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If QuoteByUIDComboBox_CACHEITEM IsNot Nothing Then
            If Not DataLayer.DBUser_List.CacheExists(QuoteByUIDComboBox_CACHEITEM.CacheItemID) OrElse QuoteByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                QuoteByUIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If ClientContactIDComboBox_CACHEITEM IsNot Nothing Then
            If Not DataLayer.Contact_SimpleList.CacheExists(ClientContactIDComboBox_CACHEITEM.CacheItemID) OrElse ClientContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientContactIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

#End Region

End Module
End Namespace
