' Holds module-wide cache handles for the supplier contact log editor, one for the record and one
' per combo box list, and IsValid reports whether they can still be used. The record handle is
' checked first, then each combo handle that has been set is checked against its own list's data
' layer. The first missing or expired handle is set to Nothing and False is returned, so callers
' must refill it before the next check.
Imports ZALRONOR.Common

Namespace ContactLog_Supplier.Editor

Friend Module SCREENDATA

    ''' <summary>
    ''' Handle for the record's own cache; IsValid returns False while it is Nothing.
    ''' </summary>
    Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ActionByUIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ActionPriorityIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property AddedByUIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property CompletedByUIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
    Public Property ContactIDComboBox_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Or does not short-circuit, so CacheExists runs even for an expired item; an expiry equal to
    ''' Date.Now counts as expired.
    ''' </summary>
    Public Function IsValid() As Boolean

        'must own cache item
        If CacheItem Is Nothing Then Return False

        'see if the cache exists
        If Not Helpers.RENNONOR.DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            'clear SCREENDATA
            CacheItem = Nothing
            Return False
        Else

            'begin other caches

            If ActionByUIDComboBox_CACHEITEM IsNot Nothing Then If Not Helpers.RENNONOR.DataLayer.DBUser_List.CacheExists(ActionByUIDComboBox_CACHEITEM.CacheItemID) Or ActionByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then ActionByUIDComboBox_CACHEITEM = Nothing : Return False

            ' A combo handle left as Nothing is skipped rather than treated as invalid, and once
            ' one fails the later ones are not checked.
            If ActionPriorityIDComboBox_CACHEITEM IsNot Nothing Then If Not Helpers.RENNONOR.DataLayer.ActionPriority.CacheExists(ActionPriorityIDComboBox_CACHEITEM.CacheItemID) Or ActionPriorityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then ActionPriorityIDComboBox_CACHEITEM = Nothing : Return False

            If AddedByUIDComboBox_CACHEITEM IsNot Nothing Then If Not Helpers.RENNONOR.DataLayer.DBUser_List.CacheExists(AddedByUIDComboBox_CACHEITEM.CacheItemID) Or AddedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then AddedByUIDComboBox_CACHEITEM = Nothing : Return False

            If CompletedByUIDComboBox_CACHEITEM IsNot Nothing Then If Not Helpers.RENNONOR.DataLayer.DBUser_List.CacheExists(CompletedByUIDComboBox_CACHEITEM.CacheItemID) Or CompletedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then CompletedByUIDComboBox_CACHEITEM = Nothing : Return False

            If ContactIDComboBox_CACHEITEM IsNot Nothing Then If Not Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheExists(ContactIDComboBox_CACHEITEM.CacheItemID) Or ContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then ContactIDComboBox_CACHEITEM = Nothing : Return False

            Return True

        End If

    End Function

End Module

End Namespace
